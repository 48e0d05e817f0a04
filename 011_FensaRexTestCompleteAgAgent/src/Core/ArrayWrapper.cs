/*
 * Lets browser script work with a .NET array through ScriptableType: it reads the length, reads
 * elements by index and writes them, wrapping and unwrapping each value as an ObjectWrapper.
 */
using System;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent.Core
{
    [ScriptableType]
    public class ArrayWrapper : ObjectWrapper
    {
        private ArrayWrapper(Array toWrap)
            : base(toWrap)
        {
        }

        /// <summary>
        /// Creates a new array of the given element type and size, so (typeof(int), 3) wraps three
        /// zero-valued ints.
        /// </summary>
        internal ArrayWrapper(Type elementType, int size)
            : this(Array.CreateInstance(elementType, size))
        {
        }

        internal static ArrayWrapper Wrap(Array toWrap)
        {
            if (toWrap == null) return null;
            return new ArrayWrapper(toWrap);
        }

        public int GetCount()
        {
            return (Unwrap() as Array).Length;
        }

        public ObjectWrapper GetItem(int index)
        {
            return ObjectWrapper.Wrap((Unwrap() as Array).GetValue(index));
        }

        public void SetItem(int index, ObjectWrapper obj)
        {
            (Unwrap() as Array).SetValue(ObjectWrapper.Unwrap(obj), index);
        }
    }
}
