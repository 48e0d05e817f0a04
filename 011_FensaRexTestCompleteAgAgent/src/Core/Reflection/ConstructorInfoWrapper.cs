/*
 * Invokes a wrapped constructor for a scriptable caller. The argument array is unwrapped and
 * copied into an object array, and the constructor is run. The arguments are then copied back, and
 * the new object is returned wrapped. The private constructor means instances come only from Wrap.
 */
using System;
using System.Windows.Browser;
using System.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
    [ScriptableType]
    public class ConstructorInfoWrapper : MethodBaseWrapper
    {
        private ConstructorInfoWrapper(ConstructorInfo toWrap) : base(toWrap){}

        public ObjectWrapper Invoke(ArrayWrapper paramsArray)
        {
            Array arr = (Array)ObjectWrapper.Unwrap(paramsArray);
            int n = arr.Length;
            Object[] parameters = new object[n];
            for (int i = 0; i < n; i++)
            {
                parameters[i] = arr.GetValue(i);
            }
            Object invResult = ((ConstructorInfo)Unwrap()).Invoke(parameters);
            // ConstructorInfo.Invoke writes ref and out results into the parameters array, so
            // copying each element back lets the caller's array see those values.
            for (int i = 0; i < n; i++)
            {
                arr.SetValue(parameters[i], i);
            }

            return ObjectWrapper.Wrap(invResult);
        }

        internal static ConstructorInfoWrapper Wrap(ConstructorInfo toWrap)
        {
            // A null ConstructorInfo gives a null wrapper rather than a wrapper around nothing.
            return toWrap == null ? null : new ConstructorInfoWrapper(toWrap);
        }
    }
}
