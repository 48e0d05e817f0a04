/*
 * Runs calls from native COM code on the thread that owns a Windows Forms control; each call ends
 * as DoCall on the caller's ItcWinFormsInvoke callback object, with two 64-bit values passed
 * through. SyncInvoke queues ComplexInvoke with BeginInvoke and waits on two Win32 manual-reset
 * events, one set when the queued call starts and one when it ends. A start timeout is reported,
 * but a call that has started is waited for to the end. AsyncInvoke queues SimpleInvokeAsync and
 * returns at once. FindType and IsValidObject use reflection to check whether a control already
 * has its window handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Security;
using System.Reflection;

namespace FensaRex.TestComplete8.Hook
{
	[ComImport]
	[SuppressUnmanagedCodeSecurity]
	[Guid("270F8A2D-1A5B-4691-9389-41139358CC6E")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface ItcClrAppDomainEvents
	{
		void OnAssemblyLoad([MarshalAs(UnmanagedType.BStr)] string LoadedAssemblyFullName);
		void OnDomainUnload();
	}

	[ComImport]
	[SuppressUnmanagedCodeSecurity]
	[Guid("C946A634-4A8B-4076-AC17-BF249B324B8C")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface ItcWinFormsInvoke
	{
		/// <summary>
		/// The only method called on the callback object; func and data arrive unchanged from
		/// SyncInvoke or AsyncInvoke.
		/// </summary>
		void DoCall(Int64 Func, Int64 Data);
	}

	[ClassInterface(ClassInterfaceType.AutoDual)]
	[Guid("4180DDE3-686B-4575-80F2-02FE05930EE3")]
	[SuppressUnmanagedCodeSecurity]
	[ComVisible(true)]
	public class WinFormsInvoke
	{
        /// <summary>
        /// SyncInvoke divides its timeout by this with integer division, so a 3000 ms timeout gives
        /// 3000 ms to the single attempt.
        /// </summary>
        const int cSyncInvokeCount = 1; //количество попыток выполнения запроса
        /// <summary>
        /// CreateEvent returns zero on failure, so this value marks an event that could not be
        /// created.
        /// </summary>
        static IntPtr BAD_EVENT_HANDLE = IntPtr.Zero;
        /// <summary>
        /// Passed to WaitForSingleObject to wait without a time limit.
        /// </summary>
        static uint INFINITE = 0xFFFFFFFF;

        [DllImport("kernel32.dll", EntryPoint = "WaitForSingleObject")]
        private static extern UInt32
        WaitForSingleObject(IntPtr handle, UInt32 timeOut);

        [DllImport("kernel32.dll", EntryPoint = "CreateEvent", CharSet = CharSet.Auto)]
        static extern IntPtr CreateEvent(IntPtr lpEventAttributes, bool bManualReset,
        bool bInitialState, string lpName);

        [DllImport("kernel32.dll", EntryPoint = "CloseHandle", CharSet = CharSet.Auto)]
        [return: MarshalAs(UnmanagedType.Bool)]
        static extern bool CloseHandle(IntPtr hObject);

        [DllImport("Kernel32.dll", EntryPoint = "SetEvent", CharSet = CharSet.Auto)]
        static extern bool SetEvent(IntPtr hEvent);

		/// <summary>
		/// Shared between the waiting thread and the control's thread. Reads and clears lock on the
		/// instance itself, the same lock ComplexInvoke holds while it reads the object and sets
		/// the start event.
		/// </summary>
		public class ObjectProvider 
		{
			private object m_Object = null;
			public ObjectProvider(object AObject)
			{
				m_Object = AObject;
			}

			public void ClearObject()
			{
				lock (this)
				{
					m_Object = null;
				}
			}

			public object GetObject()
			{
				lock (this)
				{
					return m_Object;
				}
			}
		}

		private delegate void SimpleInvokeDelegate(object events, Int64 func, Int64 data);
		private SimpleInvokeDelegate simpleInvokeDelegate;

		private delegate void ComplexInvokeDelegate(ObjectProvider op, Int64 func, Int64 data, IntPtr evBegin, IntPtr evEnd);
		private ComplexInvokeDelegate complexInvokeDelegate;

		/// <summary>
		/// The delegates are built once here and reused for every BeginInvoke.
		/// </summary>
		public WinFormsInvoke()
		{
			simpleInvokeDelegate = new SimpleInvokeDelegate(this.SimpleInvokeAsync);
			complexInvokeDelegate = new ComplexInvokeDelegate(this.ComplexInvoke);
		}

        //----------------------------------------------------------
        // Синхронный вызов с ограничением по времени ожидания
		public void SyncInvoke(System.ComponentModel.ISynchronizeInvoke control, 
							 [MarshalAs(UnmanagedType.Interface)] Object events, 
							 Int64 func, 
							 Int64 data,
                             uint timeout,
                             out bool timeouted)
		{
            uint tryTimeout = timeout / cSyncInvokeCount;

			// Starts as true, so breaking out after a failed CreateEvent reports a timeout.
			timeouted = true;
			try
			{
				if (control.InvokeRequired)
				{
                    for (int i = 0; i < cSyncInvokeCount; i++)
						{
							// Manual-reset and initially unsignalled: once set it stays set, so
							// the zero-timeout check below still sees it.
							IntPtr evBegin = CreateEvent(IntPtr.Zero, true, false, null);
                            if (evBegin == BAD_EVENT_HANDLE)
                            {
                                timeouted = true;
                                break;
                            }
                            IntPtr evEnd = CreateEvent(IntPtr.Zero, true, false, null);
							ObjectProvider op = new ObjectProvider(events);
							try
							{
								IAsyncResult ias = control.BeginInvoke(complexInvokeDelegate, new object[] {	op, 
																												func,
																												data,
																												evBegin, 
																												evEnd});
								//уступаем квант нашего времени
									Thread.Sleep(0);
									// A result of 0 means the event was signalled. Any other
									// result clears the object, so a ComplexInvoke still in the
									// queue skips the call.
									if (WaitForSingleObject(evBegin, tryTimeout) != 0) 
									{
										op.ClearObject();
									//неудача!
									}
                                
                                // Checked again after clearing, because the call may have started
                                // between the timeout and ClearObject. Since the start is
                                // signalled under the provider's lock, this answer is final.
                                timeouted = (WaitForSingleObject(evBegin, 0) != 0);

								if (!timeouted)
								{
									// If evEnd could not be created, completion is awaited through
									// EndInvoke instead.
									if (evEnd != BAD_EVENT_HANDLE)
									{
										//вызов запущен - ждем завершения по событию
										WaitForSingleObject(evEnd, INFINITE);
									} else 
									{
										//дождались окончательного выполнения...
										control.EndInvoke(ias);
									}
									
									return;
								}
							} finally
							{
								// The handles are closed here, even after a timeout, while a
								// queued ComplexInvoke may still hold them. It only touches them
								// after it has signalled the start under the provider's lock,
								// before ClearObject ran, and then this caller waits for evEnd.
								CloseHandle(evBegin);
								CloseHandle(evEnd);
								op.ClearObject();
							}
						}
				} else
				{
					//выполняем синхронно, так как в данный момент "доступны"
					timeouted = false;
					//здесь делаем внутренний вызов...
					SimpleInvoke(events, func, data);
				}
			} finally
			{
				// Releases the caller's reference on every path, whether or not the queued call
				// ran.
				if (Marshal.IsComObject(events))
					Marshal.ReleaseComObject(events);
			}
		}

		public void AsyncInvoke(System.ComponentModel.ISynchronizeInvoke control, [MarshalAs(UnmanagedType.Interface)] Object events, Int64 func, Int64 data)
		{
			if (control.InvokeRequired)
			{
				// Ownership of events passes to SimpleInvokeAsync, which releases it on the
				// control's thread.
				control.BeginInvoke(simpleInvokeDelegate, new object[] {events, func, data});
			} else
			{
				SimpleInvokeAsync(events, func, data);
			}
		}



		/// <summary>
		/// Releases events after the call, because AsyncInvoke hands the reference to this method.
		/// </summary>
		private void SimpleInvokeAsync(object events, Int64 func, Int64 data)
		{
			SimpleInvoke(events, func, data);
			if (Marshal.IsComObject(events))
				Marshal.ReleaseComObject(events);
		}

		/// <summary>
		/// The cast throws InvalidCastException if the object does not implement ItcWinFormsInvoke.
		/// </summary>
		private void SimpleInvoke(object events, Int64 func, Int64 data)
		{
			((ItcWinFormsInvoke)events).DoCall( func, data);
		}

		private void ComplexInvoke(ObjectProvider op, Int64 func, Int64 data, IntPtr evBegin, IntPtr evEnd)
		{
			// A null object means the caller has already given up on this request after its
			// timeout. The object is fetched and the start signalled under the provider's lock,
			// so a caller that clears it either sees the start or makes this call skip; the
			// caller then waits on evEnd without a time limit.
			object methods;
			lock (op)
			{
				methods = op.GetObject();
				if (methods != null)
					SetEvent(evBegin);
			}
			if (methods != null) {
				// Exceptions from DoCall are swallowed here, so none leaves ComplexInvoke.
				try
				{
					try
					{
						SimpleInvoke(methods, func, data);
					} finally
					{
						// Set in a finally block so a throwing DoCall still frees the caller,
						// which waits on evEnd with no limit.
						if (evEnd != BAD_EVENT_HANDLE) SetEvent(evEnd);
					}
				} catch 
				{
				}	
			}
		}

		/// <summary>
		/// Searches the loaded assemblies of the current AppDomain in the order GetAssemblies
		/// returns them. It returns the first match, or null if nothing matches or an exception
		/// occurs.
		/// </summary>
		public Type FindType(string TypeName)
		{
			Type Result = null;
			try
			{
				AppDomain domain = AppDomain.CurrentDomain;
				Assembly[] assemblies = domain.GetAssemblies();
						
				for (int i = 0; i < assemblies.Length; i++)
				{
					Result = assemblies[i].GetType(TypeName, false);
					if (Result != null)
					{
						break;
					}
				}
            } catch
            {
            }
			return Result;
		}

		/// <summary>
		/// Returns false only for an instance of a class derived from Control whose handle is not
		/// yet created. Null, non-controls and a plain Control instance all return true, because
		/// IsSubclassOf excludes the type itself.
		/// </summary>
		public bool IsValidObject([MarshalAs(UnmanagedType.IUnknown)] object ObjectForValidation)
		{
			if (ObjectForValidation == null)
				return true;

			// Looked up by name, so the check works without a direct reference to Windows Forms.
			Type ControlType = FindType("System.Windows.Forms.Control");
			if (ControlType == null)
				return true;

			if (ObjectForValidation.GetType().IsSubclassOf(ControlType) == false)
				return true;

			PropertyInfo PropInfo = ControlType.GetProperty("IsHandleCreated", BindingFlags.Public | BindingFlags.Instance);

			if (PropInfo == null)
				return true;

			return (bool)PropInfo.GetValue(ObjectForValidation, null);
		}		
	}
}
