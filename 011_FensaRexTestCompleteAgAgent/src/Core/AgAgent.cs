/*
 * Exposes a script-callable bridge that lets a script host inspect and drive the running
 * Silverlight application. AgAgent hands out NotifyingAgAgent instances, each keyed by a counter.
 * Each one holds the host's ScriptObject callback, which Initialize must set before any call that
 * invokes it. Through that callback it relays application exit, synchronized native calls and
 * recording events back to the host. Recording providers are created through a notifying agent,
 * which acts as their event source and forwards events only between StartRecording and
 * StopRecording. The rest of AgAgent converts values across the script boundary (Box builds
 * managed objects from script-friendly parts, Unbox splits them back) and reaches the visual tree,
 * assemblies and UI Automation through wrappers.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Reflection;
using FensaRex.TestComplete.AgAgent.Core.Reflection;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace FensaRex.TestComplete.AgAgent.Core {
    /// <summary>
    /// ScriptableType lets the HTML bridge expose the public members to script. Instances keep the
    /// registry of notifying agents; the option setters change shared state in NativeUITreeAgent.
    /// </summary>
    [ScriptableType]
    public class AgAgent {
        /// <summary>
        /// Per-client agent that serves as IEventSourceAgent for recording providers and as
        /// IRecordingEventAgent for recording events. It forwards both to the host through
        /// nativeCallback. Only CreateNotifyingAgent creates it and assigns its key.
        /// </summary>
        [ScriptableType]
        public class NotifyingAgAgent : IEventSourceAgent, IRecordingEventAgent {
            private int key;
            /// <summary>
            /// Script object supplied by the host in Initialize. Every NativeCallback_ method
            /// invokes a named member on it, so it must be set first. It is cleared on dispose and
            /// on application exit.
            /// </summary>
            private ScriptObject nativeCallback;
            /// <summary>
            /// Gate for recording: while false, CreateRecordingEvent returns null and
            /// ProcessRecordingEvent returns false. It starts false.
            /// </summary>
            private bool isRecordingInProgress;

            internal NotifyingAgAgent(int key) {
                this.key = key;
            }

            /// <summary>
            /// Stores the callback, subscribes to application exit so the host hears when the app
            /// closes, then invokes the host's Test member at once. An exception from that call
            /// propagates to the caller. flags is not read.
            /// </summary>
            public void Initialize(ScriptObject nativeCallback, int flags) {
                this.nativeCallback = nativeCallback;
                Application.Current.Exit += new EventHandler(Application_Exit);

                NativeCallback_Test();
            }

            public int GetKey() {
                return key;
            }

            /// <summary>
            /// A new delegate over the same instance method compares equal to the one added in
            /// Initialize, so this removes that subscription. Called by DisposeNotifyingAgent and
            /// at the end of Application_Exit.
            /// </summary>
            internal void Dispose() {
                Application.Current.Exit -= new EventHandler(Application_Exit);
                ClearNativeCallback();
            }

            /// <summary>
            /// Drops the reference to the host's script object, then forces a full collection and
            /// waits for finalizers. The released object is thus collected and finalized before the
            /// method returns.
            /// </summary>
            private void ClearNativeCallback() {
                nativeCallback = null;
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
            }

            /// <summary>
            /// Each NativeCallback_ wrapper invokes the host member of the same name with its
            /// arguments in order. The ones returning a value cast the host's returned object to
            /// the expected type.
            /// </summary>
            private void NativeCallback_CallFunction(int funcLo, int funcHi, int dataLo, int dataHi) {
                nativeCallback.Invoke("CallFunction", funcLo, funcHi, dataLo, dataHi);
            }

            private void NativeCallback_OnApplicationExit() {
                nativeCallback.Invoke("OnApplicationExit");
            }

            private string NativeCallback_CreateRecordingEvent(string eventType) {
                return (string) nativeCallback.Invoke("CreateRecordingEvent", eventType);
            }

            private bool NativeCallback_ProcessRecordingEvent(string eventId,
                                                              string controlObjectMoniker, string controlHookObjectKey) {
                return (bool) nativeCallback.Invoke("ProcessRecordingEvent", 
                                                    eventId, controlObjectMoniker, controlHookObjectKey);
            }

            private void NativeCallback_SetRecordingEventData(string eventId, string dataType, object data) {
                nativeCallback.Invoke("SetRecordingEventData", eventId, dataType, data);
            }

            private void NativeCallback_Test() {
                nativeCallback.Invoke("Test");
            }
            
            /// <summary>
            /// Both sync queries unwrap the script-side wrapper and defer to SyncAgent.
            /// </summary>
            public bool IsSyncObject(ObjectWrapper syncObject) {
                return SyncAgent.IsSyncObject(ObjectWrapper.Unwrap(syncObject));
            }

            public bool NeedSyncInvoke(ObjectWrapper syncObject) {
                return SyncAgent.NeedSyncInvoke(ObjectWrapper.Unwrap(syncObject));
            }

            /// <summary>
            /// Signature SyncAgent receives in SyncInvoke; its four ints come from the object array
            /// built there, in the same order.
            /// </summary>
            delegate void CallNativeFunctionDelegate(int funcLo, int funcHi, int dataLo, int dataHi);

            private void CallNativeFunction(int funcLo, int funcHi, int dataLo, int dataHi) {
                NativeCallback_CallFunction(funcLo, funcHi, dataLo, dataHi);
            }

            /// <summary>
            /// Gives SyncAgent the unwrapped object, a delegate that forwards to the host's
            /// CallFunction, the four ints as arguments and the timeout converted to uint through
            /// InteropAgent. Returns true when the result's Timeouted flag is false, and false when
            /// the wait timed out.
            /// </summary>
            public bool SyncInvoke(ObjectWrapper syncObject,
                                          int funcLo, int funcHi, int dataLo, int dataHi,
                                          int timeout) {
                return !SyncAgent.SyncInvoke(ObjectWrapper.Unwrap(syncObject),
                                             new CallNativeFunctionDelegate(CallNativeFunction),
                                             new object[] { funcLo, funcHi, dataLo, dataHi },
                                             InteropAgent.GetUInt32FromInt32(timeout)).Timeouted;
            }

            /// <summary>
            /// Tries to notify the host, swallowing any exception, then clears the callback and
            /// disposes, which unsubscribes this handler. If the callback is already null the host
            /// is not notified, but Dispose still runs.
            /// </summary>
            private void Application_Exit(object sender, EventArgs e) {
                if (nativeCallback != null) {
                    try {
                        NativeCallback_OnApplicationExit();
                    } catch {
                    }
                    ClearNativeCallback();
                }
                Dispose();
            }

            public void StartRecording() {
                isRecordingInProgress = true;
            }

            /// <summary>
            /// Looks up the provider type by assembly and type name through AssembliesAgent and
            /// wraps it; the result is meant as the type argument of CreateRecordingProvider.
            /// </summary>
            public TypeWrapper FindRecordingProviderType(string assemblyName, string typeName) {
                Type type = AssembliesAgent.FindType(assemblyName, typeName);
                return TypeWrapper.Wrap(type);
            }

            /// <summary>
            /// Builds the provider through its public parameterless constructor, then lets it
            /// decide whether to accept the control. This agent becomes its event source, so the
            /// provider's events reach the host through CreateRecordingEvent and
            /// ProcessRecordingEvent. Returns null when the provider declines the control or
            /// attaching to it throws.
            /// </summary>
            public ObjectWrapper CreateRecordingProvider(TypeWrapper type, ObjectWrapper control,
                                                         string controlObjectMoniker, string controlHookObjectKey) {
                Type eventProviderType = (Type)ObjectWrapper.Unwrap(type);
                object providedControl = ObjectWrapper.Unwrap(control);
                ConstructorInfo ctor = eventProviderType.GetConstructor(new Type[] { });
                object recordingProviderObject = ctor.Invoke(new object[] { });
                BaseRecordingProvider eventProvider = recordingProviderObject as BaseRecordingProvider;

                if (!eventProvider.InitializeRecordingProvider(providedControl, controlObjectMoniker, controlHookObjectKey, this))
                    return null;

                return ObjectWrapper.Wrap(eventProvider);
            }
            
            /// <summary>
            /// Detaches the provider from its control and drops its references; the wrapper must
            /// hold a BaseRecordingProvider or the cast throws.
            /// </summary>
            public void DisposeRecordingProvider(ObjectWrapper recordingProvider) {
                ((BaseRecordingProvider)ObjectWrapper.Unwrap(recordingProvider)).DisposeRecordingProvider();
            }

            public void StopRecording() {
                isRecordingInProgress = false;
            }

            /// <summary>
            /// Asks the host for a new event id, passing the GUID as a string, and binds it to this
            /// agent in a RecordingEvent. Returns null when recording is stopped or the host call
            /// throws.
            /// </summary>
            public IRecordingEvent CreateRecordingEvent(Guid eventType) {
                if (!IsRecordingInProgress())
                    return null;
                IRecordingEvent result = null;
                try {
                    string eventId = NativeCallback_CreateRecordingEvent(InteropAgent.GuidToString(eventType));
                    result = new RecordingEvent(eventId, this);
                } catch {
                }
                return result;
            }

            /// <summary>
            /// Sends the event id with the control's moniker and hook key to the host and returns
            /// the host's answer. Returns false when recording is stopped, when the event lacks
            /// IRecordingEventInternal (so no id can be read), or when the host call throws.
            /// </summary>
            public bool ProcessRecordingEvent(IRecordingEvent recordingEvent,
                                              string controlObjectMoniker, string controlHookObjectKey) {
                if (!IsRecordingInProgress())
                    return false;

                if (!(recordingEvent is IRecordingEventInternal))
                    return false;

                string eventId = (recordingEvent as IRecordingEventInternal).GetEventId();
                bool result = false;
                try {
                    result = NativeCallback_ProcessRecordingEvent(eventId, controlObjectMoniker, controlHookObjectKey);
                } catch {
                }
                return result;
            }

            public bool IsRecordingInProgress() {
                return isRecordingInProgress;
            }

            /// <summary>
            /// Passes an event's data to the host without checking the recording flag. Host
            /// exceptions are swallowed, so the caller gets no failure signal.
            /// </summary>
            public void SetRecordingEventData(string eventId, Guid dataType, object data) {
                try {
                    NativeCallback_SetRecordingEventData(eventId, InteropAgent.GuidToString(dataType), data);
                } catch {
                }
            }
        }

        /// <summary>
        /// Status codes returned by GetStatus.
        /// </summary>
        private const int cAgStatus_RuntimeIsNotSupported = 0;
        private const int cAgStatus_RuntimeIsSupported = 1;
        private const int cAgStatus_RuntimeIsSupportedPartially = 2;

        private const int cAgProtocol_CurrentVersion = 1;

        /// <summary>
        /// The only option name SetOptionBool acts on, matched by exact, case-sensitive comparison.
        /// </summary>
        private const string cAgOption_IncludeAllControls = "IncludeAllControls";

        /// <summary>
        /// Live notifying agents by key, locked on the dictionary itself for every access. nextKey
        /// starts at 0 and grows by one per agent created.
        /// </summary>
        private Dictionary<int, NotifyingAgAgent> notifyingAgents = new Dictionary<int, NotifyingAgAgent>();
        private int nextKey;

        /// <summary>
        /// Under the lock, creates the agent with the current key, registers it and advances the
        /// counter, so the first three agents get keys 0, 1 and 2. The returned agent still needs
        /// Initialize before its callbacks work.
        /// </summary>
        public NotifyingAgAgent CreateNotifyingAgent() {
            NotifyingAgAgent agent = null;
            lock (notifyingAgents) {
                agent = new NotifyingAgAgent(nextKey);
                notifyingAgents.Add(nextKey, agent);
                ++nextKey;
            }
            return agent;
        }

        /// <summary>
        /// Removes the agent under the lock but disposes it outside the lock. An unknown or already
        /// removed key leaves agent null and does nothing.
        /// </summary>
        public void DisposeNotifyingAgent(int key) {
            NotifyingAgAgent agent = null;
            lock (notifyingAgents) {
                notifyingAgents.TryGetValue(key, out agent);
                notifyingAgents.Remove(key);
            }
            if (agent != null) {
                agent.Dispose();
            }
        }

        /// <summary>
        /// Reports full support (1) when NativeUIAgent says the runtime can list open popups,
        /// otherwise partial support (2).
        /// </summary>
        public int GetStatus() {
            if (UI.NativeUIAgent.DoesRuntimeSupportsGetOpenPopups()) {
                return cAgStatus_RuntimeIsSupported;
            }
            return cAgStatus_RuntimeIsSupportedPartially;
        }

        public string GetMinimalRuntimeVersion() {
            return "4.0.50826";
        }

        public int GetProtocolVersion() {
            return cAgProtocol_CurrentVersion;
        }

        public void SendCommand(string name) {
        }

        /// <summary>
        /// Only IncludeAllControls is recognized, and it sets a static flag on NativeUITreeAgent
        /// shared by every agent. Other names are ignored.
        /// </summary>
        public void SetOptionBool(string name, bool value) {
            if (name == cAgOption_IncludeAllControls) {
                UI.NativeUITreeAgent.includeAllControls = value;
            }
        }

        public void SetOptionInt32(string name, int value) {
        }

        public void SetOptionString(string name, string value) {
        }

        /// <summary>
        /// The Get...Type methods give script code wrapped System types, for example as the element
        /// type passed to NewArray.
        /// </summary>
        public TypeWrapper GetSByteType() {
            return TypeWrapper.Wrap(typeof(sbyte));
        }

        public TypeWrapper GetByteType() {
            return TypeWrapper.Wrap(typeof(byte));
        }

        public TypeWrapper GetInt16Type() {
            return TypeWrapper.Wrap(typeof(short));
        }

        public TypeWrapper GetUInt16Type() {
            return TypeWrapper.Wrap(typeof(ushort));
        }

        public TypeWrapper GetInt32Type() {
            return TypeWrapper.Wrap(typeof(int));
        }

        public TypeWrapper GetUInt32Type() {
            return TypeWrapper.Wrap(typeof(uint));
        }

        public TypeWrapper GetInt64Type() {
            return TypeWrapper.Wrap(typeof(long));
        }

        public TypeWrapper GetUInt64Type() {
            return TypeWrapper.Wrap(typeof(ulong));
        }

        public TypeWrapper GetSingleType() {
            return TypeWrapper.Wrap(typeof(float));
        }

        public TypeWrapper GetDoubleType() {
            return TypeWrapper.Wrap(typeof(double));
        }

        public TypeWrapper GetDecimalType() {
            return TypeWrapper.Wrap(typeof(decimal));
        }

        public TypeWrapper GetDBNullType() {
            return TypeWrapper.Wrap(typeof(DBNull));
        }

        public TypeWrapper GetStringType() {
            return TypeWrapper.Wrap(typeof(string));
        }

        public TypeWrapper GetBooleanType() {
            return TypeWrapper.Wrap(typeof(bool));
        }

        public TypeWrapper GetDateTimeType() {
            return TypeWrapper.Wrap(typeof(DateTime));
        }

        public TypeWrapper GetObjectType() {
            return TypeWrapper.Wrap(typeof(object));
        }

        public TypeWrapper GetArrayType() {
            return TypeWrapper.Wrap(typeof(Array));
        }

        public TypeWrapper GetObjectArrayType() {
            return TypeWrapper.Wrap(typeof(object[]));
        }

        /// <summary>
        /// Unwraps the element type and builds an ArrayWrapper of the given size; the wrapper must
        /// hold a Type or the cast throws.
        /// </summary>
        public ArrayWrapper NewArray(TypeWrapper elementType, int size) {
            return new ArrayWrapper((Type)ObjectWrapper.Unwrap(elementType), size);
        }

        /// <summary>
        /// Box methods take values in forms the script bridge can pass, convert them to the exact
        /// managed type and wrap the boxed object; the Unbox methods below reverse them.
        /// </summary>
        public ObjectWrapper BoxBoolean(bool value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxSByte(sbyte value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxByte(byte value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
        /// <summary>
        /// The character code arrives as uint. Convert.ToChar turns 65 into 'A' and throws
        /// OverflowException above 0xFFFF.
        /// </summary>
        public ObjectWrapper BoxChar(uint value) {
            object result = Convert.ToChar(value);
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxInt16(short value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxUInt16(ushort value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxInt32(int value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}

		/// <summary>
		/// The value arrives as int and is converted with InteropAgent.GetUInt32FromInt32. The
		/// boxed object is therefore a uint, which is what UnboxUInt32 casts back to.
		/// </summary>
		public ObjectWrapper BoxUInt32(int value) {
            object result = InteropAgent.GetUInt32FromInt32(value);
            return ObjectWrapper.Wrap(result);
		}
		
		/// <summary>
		/// 64-bit values arrive as two 32-bit halves. The low half is converted to uint before
		/// InteropAgent.Int64FromComponents combines it with the signed high half. UnboxInt64Hi and
		/// UnboxInt64Lo split it again.
		/// </summary>
		public ObjectWrapper BoxInt64(int lo, int hi) {
            object result = InteropAgent.Int64FromComponents(InteropAgent.GetUInt32FromInt32(lo), hi);
            return ObjectWrapper.Wrap(result);
		}
		
		/// <summary>
		/// Unsigned variant: both halves go through GetUInt32FromInt32 before UInt64FromComponents
		/// combines them.
		/// </summary>
		public ObjectWrapper BoxUInt64(int lo, int hi) {
            object result = InteropAgent.UInt64FromComponents(InteropAgent.GetUInt32FromInt32(lo), InteropAgent.GetUInt32FromInt32(hi));
            return ObjectWrapper.Wrap(result);
		}
		
		/// <summary>
		/// Pointer-sized values are carried as 64 bits in two halves and built the same way as
		/// BoxInt64 and BoxUInt64.
		/// </summary>
		public ObjectWrapper BoxIntPtr(int lo, int hi) {
            object result = new IntPtr(InteropAgent.Int64FromComponents(InteropAgent.GetUInt32FromInt32(lo), hi));
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxUIntPtr(int lo, int hi) {
            object result = new UIntPtr(InteropAgent.UInt64FromComponents(InteropAgent.GetUInt32FromInt32(lo), InteropAgent.GetUInt32FromInt32(hi)));
            return ObjectWrapper.Wrap(result);
		}

		public ObjectWrapper BoxSingle(float value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxDouble(double value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		/// <summary>
		/// lo, mid and hi form the 96-bit integer and scale counts decimal places, so (15, 0, 0,
		/// false, 1) gives 1.5. A scale above 28 throws ArgumentOutOfRangeException. The
		/// UnboxDecimal methods return the same five parts.
		/// </summary>
		public ObjectWrapper BoxDecimal(int lo, int mid, int hi, bool isNegative, byte scale) {
            object result = new decimal(lo, mid, hi, isNegative, scale);
            return ObjectWrapper.Wrap(result);
		}

		/// <summary>
		/// Parses ignoring case. Enum.Parse also accepts numeric strings and comma-separated flag
		/// names, and throws on a name the type lacks. The wrapper must hold an enum Type.
		/// </summary>
		public ObjectWrapper BoxEnum(TypeWrapper type, string value) {
            return ObjectWrapper.Wrap(Enum.Parse((Type)ObjectWrapper.Unwrap(type), value, true));
		}

		/// <summary>
		/// Whole seconds only; out-of-range parts throw ArgumentOutOfRangeException.
		/// </summary>
		public ObjectWrapper BoxDateTime(int year, int month, int day, int hour, int minute, int second) {
            object result = new DateTime(year, month, day, hour, minute, second);
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxString(string value) {
            object result = value;
            return ObjectWrapper.Wrap(result);
		}
		
		public ObjectWrapper BoxDBNull() {
			return ObjectWrapper.Wrap(DBNull.Value);
		}

		/// <summary>
		/// Unbox methods cast the unwrapped object directly, and unboxing needs the exact type. A
		/// boxed short passed to UnboxInt32 throws InvalidCastException, and null throws for every
		/// value type.
		/// </summary>
		public bool UnboxBoolean(ObjectWrapper value) {
            return (bool)ObjectWrapper.Unwrap(value);
		}

		public sbyte UnboxSByte(ObjectWrapper value) {
            return (sbyte)ObjectWrapper.Unwrap(value);
		}

		public byte UnboxByte(ObjectWrapper value) {
            return (byte)ObjectWrapper.Unwrap(value);
		}

		public char UnboxChar(ObjectWrapper value) {
            return (char)ObjectWrapper.Unwrap(value);
		}
		
		public short UnboxInt16(ObjectWrapper value) {
            return (short)ObjectWrapper.Unwrap(value);
		}

		public ushort UnboxUInt16(ObjectWrapper value) {
            return (ushort)ObjectWrapper.Unwrap(value);
		}

		public int UnboxInt32(ObjectWrapper value) {
            return (int)ObjectWrapper.Unwrap(value);
		}

		public uint UnboxUInt32(ObjectWrapper value) {
            return (uint)ObjectWrapper.Unwrap(value);
		}

		/// <summary>
		/// Hi and Lo pairs split a 64-bit value through InteropAgent, so the script side calls both
		/// to rebuild it. Each call unwraps and reads the value again.
		/// </summary>
		public int UnboxInt64Hi(ObjectWrapper value) {
            return InteropAgent.Int64Hi((long)ObjectWrapper.Unwrap(value));
		}

		public uint UnboxInt64Lo(ObjectWrapper value) {
            return InteropAgent.Int64Lo((long)ObjectWrapper.Unwrap(value));
		}

		public uint UnboxUInt64Hi(ObjectWrapper value) {
            return InteropAgent.UInt64Hi((ulong)ObjectWrapper.Unwrap(value));
		}

		public uint UnboxUInt64Lo(ObjectWrapper value) {
            return InteropAgent.UInt64Lo((ulong)ObjectWrapper.Unwrap(value));
		}

		/// <summary>
		/// IntPtr and UIntPtr are widened to 64 bits first, then split like Int64 and UInt64.
		/// </summary>
		public int UnboxIntPtrHi(ObjectWrapper value) {
            return InteropAgent.Int64Hi(((IntPtr)ObjectWrapper.Unwrap(value)).ToInt64());
		}

		public uint UnboxIntPtrLo(ObjectWrapper value) {
            return InteropAgent.Int64Lo(((IntPtr)ObjectWrapper.Unwrap(value)).ToInt64());
		}

		public uint UnboxUIntPtrHi(ObjectWrapper value) {
            return InteropAgent.UInt64Hi(((UIntPtr)ObjectWrapper.Unwrap(value)).ToUInt64());
		}

		public uint UnboxUIntPtrLo(ObjectWrapper value) {
            return InteropAgent.UInt64Lo(((UIntPtr)ObjectWrapper.Unwrap(value)).ToUInt64());
		}

		public float UnboxSingle(ObjectWrapper value) {
            return (float)ObjectWrapper.Unwrap(value);
		}

		public double UnboxDouble(ObjectWrapper value) {
            return (double)ObjectWrapper.Unwrap(value);
		}

		/// <summary>
		/// Decimal.GetBits returns four ints: the low, middle and high words of the 96-bit integer,
		/// then a flags word. For 1.5 these are 15, 0, 0 and 0x00010000.
		/// </summary>
		public int UnboxDecimalLo(ObjectWrapper value) {
            int[] bits = Decimal.GetBits((decimal)ObjectWrapper.Unwrap(value));
            return bits[0];
		}

		public int UnboxDecimalMid(ObjectWrapper value) {
            int[] bits = Decimal.GetBits((decimal)ObjectWrapper.Unwrap(value));
            return bits[1];
		}

		public int UnboxDecimalHi(ObjectWrapper value) {
            int[] bits = Decimal.GetBits((decimal)ObjectWrapper.Unwrap(value));
            return bits[2];
		}
		
		/// <summary>
		/// The scale sits in bits 16 to 23 of the flags word; for 1.5 the mask and shift give 1.
		/// </summary>
		public byte UnboxDecimalScale(ObjectWrapper value) {
            int[] bits = Decimal.GetBits((decimal)ObjectWrapper.Unwrap(value));
            return Convert.ToByte((bits[3] & 0x00FF0000) >> 16);
		}
		
		/// <summary>
		/// The sign is bit 31 of the flags word, set for negative values.
		/// </summary>
		public bool UnboxDecimalIsNegative(ObjectWrapper value) {
            int[] bits = Decimal.GetBits((decimal)ObjectWrapper.Unwrap(value));
            return ((bits[3] & 0x80000000) != 0);
		}

		/// <summary>
		/// Returns the constant's name when exactly one matches. When GetName gives null, as for
		/// combined flags or undefined values, it falls back to the number via format "d", for
		/// example "3".
		/// </summary>
		public string UnboxEnum(ObjectWrapper value) {
            Enum enumValue = (Enum)ObjectWrapper.Unwrap(value);
            string result = null;
            try {
                result = Enum.GetName(enumValue.GetType(), enumValue);
            } catch {
            }
            if (result == null)
                result = enumValue.ToString("d");
            return result;
		}

		/// <summary>
		/// Returned as an OLE Automation date: a double counting days, with the time of day as the
		/// fraction. This is not the parts form that BoxDateTime takes.
		/// </summary>
		public double UnboxDateTime(ObjectWrapper value) {
            return ((DateTime)ObjectWrapper.Unwrap(value)).ToOADate();
		}

		public string UnboxString(ObjectWrapper value) {
            return (string)ObjectWrapper.Unwrap(value);
		}

        public ObjectWrapper GetCurrentApplication() {
            return ObjectWrapper.Wrap(Application.Current);
        }

        /// <summary>
        /// Copies AssembliesAgent's list into an array for ArrayWrapper.Wrap; later changes to the
        /// list do not affect the returned array.
        /// </summary>
        public ArrayWrapper GetAssemblies() {
            List<Assembly> list = AssembliesAgent.GetAssemblies();
            Assembly[] assemblies = new Assembly[list.Count];
            list.CopyTo(assemblies);
            return ArrayWrapper.Wrap(assemblies);
        }

        public void GC_Collect() {
            GC.Collect();
        }

        /// <summary>
        /// Static entry points for managed callers; the instance PrintVisualTree methods below
        /// reach them from script.
        /// </summary>
        public static void SlPrintVisualTree() {
            UI.NativeUIAgent.PrintVisualTree();
        }

        public static void SlPrintVisualTreeFor(DependencyObject root) {
            UI.NativeUIAgent.PrintVisualTreeFor(root);
        }

        public void PrintVisualTree() {
            SlPrintVisualTree();
        }

        /// <summary>
        /// A root that is not a DependencyObject reaches NativeUIAgent as null through the as cast.
        /// </summary>
        public void PrintVisualTreeFor(ObjectWrapper root) {
            SlPrintVisualTreeFor(root.Unwrap() as DependencyObject);
        }

        /// <summary>
        /// Returns null when the parent is a non-null object that is not a DependencyObject. A null
        /// parent is passed on as null to NativeUITreeAgent. The children list is exposed through a
        /// wrapped enumerator.
        /// </summary>
        public EnumeratorWrapper NUIObject_GetChildren(ObjectWrapper parent) {
            object parentRef = ObjectWrapper.Unwrap(parent);
            if (parentRef != null && !(parentRef is DependencyObject))
                return null;
            List<DependencyObject> children = UI.NativeUITreeAgent.NUIObject_GetChildren(parentRef as DependencyObject);
            return EnumeratorWrapper.Wrap(children.GetEnumerator());
        }

        /// <summary>
        /// True only for UIElement instances; null and other objects give false.
        /// </summary>
        public bool NUIObject_IsUIElement(ObjectWrapper value) {
            return (ObjectWrapper.Unwrap(value) as UIElement) != null;
        }

        public ObjectWrapper GetNUIObjectFromPoint(int left, int top) {
            return ObjectWrapper.Wrap(UI.NativeUITreeAgent.GetNUIObjectFromPoint(left, top));
        }

        public ObjectWrapper GetFocusedNUIObject() {
            return ObjectWrapper.Wrap(UI.NativeUITreeAgent.GetFocusedNUIObject());
        }

        /// <summary>
        /// A provider that is not an IRawElementProviderSimple reaches UIAutomationAgent as null
        /// through the as cast.
        /// </summary>
        public ObjectWrapper GetUIAPeerFromUIAProvider(ObjectWrapper provider) {
            return ObjectWrapper.Wrap(UI.UIAutomationAgent.PeerFromProvider(ObjectWrapper.Unwrap(provider)
		                as System.Windows.Automation.Provider.IRawElementProviderSimple));
        }
        public ObjectWrapper GetUIASafeProviderFromUIAProvider(ObjectWrapper provider) {
            return ObjectWrapper.Wrap(UI.UIAutomationAgent.SafeProviderFromProvider(ObjectWrapper.Unwrap(provider)));
        }

        /// <summary>
        /// An object that is not an AutomationPeer reaches UIAutomationAgent as null; the pattern
        /// name is passed through unchanged.
        /// </summary>
        public ObjectWrapper AutomationPeer_GetPattern(ObjectWrapper self, string pattern) {
            return ObjectWrapper.Wrap(UI.UIAutomationAgent.AutomationPeer_GetPattern(ObjectWrapper.Unwrap(self)
                                                                                          as System.Windows.Automation.Peers.AutomationPeer,
                                                                                      pattern));
        }
    }
}
