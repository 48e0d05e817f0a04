/*
 * Lets browser script work with one reflected field: its type, its modifier flags, and reading or
 * writing its value on a wrapped instance.
 */
using System.Reflection;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
    [ScriptableType]
    public class FieldInfoWrapper : MemberInfoWrapper
    {
        private FieldInfoWrapper(FieldInfo toWrap)
            : base(toWrap)
        {
        }

        internal static FieldInfoWrapper Wrap(FieldInfo toWrap)
        {
            if (toWrap == null) return null;
            return new FieldInfoWrapper(toWrap);
        }

        protected override int DoGetModifiers()
        {
            FieldInfo real = (FieldInfo)Unwrap();
            // Only the private, public and static flags reach the base encoding, so other access
            // levels are not told apart here.
            return GetMemberModifiers(real.IsPrivate, real.IsPublic, real.IsStatic);
        }
        public TypeWrapper GetFieldType()
        {
            return (TypeWrapper.Wrap((Unwrap() as FieldInfo).FieldType));
        }
        /// <summary>
        /// For a static field, reflection ignores the target, so any self works.
        /// </summary>
        public ObjectWrapper GetValue(ObjectWrapper self)
        {
            return (ObjectWrapper.Wrap((Unwrap() as FieldInfo).GetValue(ObjectWrapper.Unwrap(self))));
        }
        public void SetValue(ObjectWrapper self, ObjectWrapper value)
        {
            (Unwrap() as FieldInfo).SetValue(ObjectWrapper.Unwrap(self), ObjectWrapper.Unwrap(value));
        }
    }
}
