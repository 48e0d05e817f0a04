/*
 * Wraps a MethodInfo so script can read its return type and invoke it on wrapped objects with
 * wrapped arguments, getting a wrapped result.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection {
	[ScriptableType]
	public class MethodInfoWrapper : MethodBaseWrapper {
		private MethodInfoWrapper(MethodInfo toWrap) : base(toWrap) {
		}

		internal static MethodInfoWrapper Wrap(MethodInfo toWrap) {
			if (toWrap == null)
				return null;
			return new MethodInfoWrapper(toWrap);
		}

		public TypeWrapper GetReturnType() {
			return TypeWrapper.Wrap(((MethodInfo)Unwrap()).ReturnType);
		}

        /// <summary>
        /// Copies the script-side array into an object[] for MethodInfo.Invoke, then copies it
        /// back, so values written to ref or out parameters reach the caller's array.
        /// </summary>
        public ObjectWrapper Invoke(ObjectWrapper self, ArrayWrapper paramsArray) {
			Array nativeArray = (Array)ObjectWrapper.Unwrap(paramsArray);
            int paramsCount = nativeArray.Length;
            object[] nativeParams = new object[paramsCount];
            for (int i = 0; i < paramsCount; ++i) 
                nativeParams[i] = nativeArray.GetValue(i);

            object invokeResult = ((MethodInfo)Unwrap()).Invoke(ObjectWrapper.Unwrap(self), nativeParams);

            for (int i = 0; i < paramsCount; ++i) 
                nativeArray.SetValue(nativeParams[i], i);

			return ObjectWrapper.Wrap(invokeResult);
		}
	}
}
