/*
 * Connects to a COM automation server chosen by ProgID. It first attaches to a running instance
 * and otherwise creates one, and records in needCallQuit whether it started the server itself.
 * After a licence check it registers the current process with the integration manager and fetches
 * the base, integration and project suite managers. The internal properties expose these managers
 * and throw EAQConnectorException while one is missing. A static count shared by every connector
 * in the process decides which Dispose is the last one, which may quit a started server and revoke
 * the OLE message filter. The message filter retries calls the busy server rejects.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using Microsoft.VisualStudio.OLE.Interop;

namespace TestComplete.VSI.Tests
{
	[Serializable]
	class TestCompleteConnector : IDisposable
	{
		/// <summary>
		/// These are the CLSCTX in-process and local-server flags; CoCreateInstance ORs them to
		/// 0x5, so either kind of server is accepted.
		/// </summary>
		const int INPROC_SERVER = 1;
		const int LOCAL_SERVER = 0x4;

		/// <summary>
		/// With PreserveSig false, a failing HRESULT becomes an exception, which
		/// InitializeComServer catches in order to fall back or give up.
		/// </summary>
		[DllImport("Ole32.dll", PreserveSig = false)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		static extern object CoCreateInstance(
			[In] ref Guid clsid,
			[MarshalAs(UnmanagedType.IUnknown)] object punkOuter,
			int context,
			[In] ref Guid iid);

		/// <summary>
		/// This throws when no instance of the class is registered as running, and that exception
		/// is what sends InitializeComServer on to create one.
		/// </summary>
		[DllImport("oleaut32.dll", PreserveSig = false)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		private static extern object GetActiveObject(
			[In] ref Guid clsid,
			int reserved);

		/// <summary>
		/// The ProgIDs are resolved through the registry by Type.GetTypeFromProgID; if the product
		/// is not registered, the lookup gives null and the connection attempt returns false.
		/// </summary>
		const string TestCompleteProgID = "TestComplete.TestCompleteApplication.8";
		const string TestExecuteProgID = "TestExecute.TestExecuteApplication.8";

		const string SSilentLogFileName = @"Silent.log";

		const string IID_TestComplete = @"148F5A09-EB10-48f9-8229-44D9B6D62007";
		const string IID_ProjectSuiteManager = @"24B6FA0B-0143-461a-9758-AEB9E9A9428B";
		/// <summary>
		/// Passed to get_Managers in CheckRegistration; the two IIDs above are used in
		/// InitializeComServer.
		/// </summary>
		const string IID_IaqLicenseManager = "{82855A11-746C-455A-B398-A3D80A20BB37}";

		/// <summary>
		/// This is true only when this connector created the server instance, and only then may
		/// Dispose call Quit.
		/// </summary>
		private bool needCallQuit = false;
		private bool disposed = false;
		/// <summary>
		/// Decides which process name Dispose looks up so that it can wait for the quit server to
		/// exit.
		/// </summary>
		private TCClientApp _product = TCClientApp.TestComplete;
		private object comServer = null;
		private ITestCompleteCOMManager comManager = null;
		private IaqBaseManager baseManager = null;
		private ItcIntegration integrationManager = null;
		private ItcProjectSuiteManager projectSuiteManager = null;

		/// <summary>
		/// Tries TestComplete first and falls back to TestExecute; the result is not kept, so
		/// callers check Initialized.
		/// </summary>
		public TestCompleteConnector()
		{
			bool res = InitializeComServer(TCClientApp.TestComplete);
			if (!res)
			{
				res = InitializeComServer(TCClientApp.TestExecute);
			}
		}

		public TestCompleteConnector(TCClientApp product)
		{
			InitializeComServer(product);
		}

		/// <summary>
		/// Runs the same release path as Dispose, including the shared count and Quit decision.
		/// </summary>
		~TestCompleteConnector()
		{
			Dispose(false);
		}

		/// <summary>
		/// Picks the licensed feature by product and begins its usage; on refusal it shows a
		/// message box, and on success or failure the finally block releases both COM objects it
		/// obtained.
		/// </summary>
		bool CheckRegistration(IaqBaseManager ABaseManager, TCClientApp product)
		{
			IaqLicenseManager LicenseManager = null;
			IaqLicensedFeature FeatureUsage = null;

			try
			{
				LicenseManager = (IaqLicenseManager)(ABaseManager.get_Managers(new Guid(IID_IaqLicenseManager)));

				LicensedFeatureID featureID;

				if (product == TCClientApp.TestComplete)
				{
					featureID = LicensedFeatureID.fiiTestComplete;
				}
				else
				{
					featureID = LicensedFeatureID.fiiVSTSIntegration;
				}

				bool result = LicenseManager.BeginFeatureUsage((uint) featureID, "Integration into Microsoft Visual Studio", ref FeatureUsage);

				if (!result)
				{
					System.Windows.Forms.MessageBox.Show("Unable to check the license for Visual Studio integration.");
					FeatureUsage.EndUsage();
				}

				return result;
			}
			finally
			{
				if (LicenseManager != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(LicenseManager);
					LicenseManager = null;
				}
				if (FeatureUsage != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(FeatureUsage);
					FeatureUsage = null;
				}
			}
		}

		/// <summary>
		/// Counts connections in the process that obtained a server. Dispose tears down only when
		/// this drops to zero. Changed through Interlocked, as the finalizer thread changes it too.
		/// </summary>
		static int comObjectRefCount = 0;

		/// <summary>
		/// Returns true only when the server, the licence check and the integration setup all
		/// succeed; every failure returns false rather than throwing.
		/// </summary>
		bool InitializeComServer(TCClientApp product)
		{
			string progID;

			if (product == TCClientApp.TestComplete)
			{
				progID = TestCompleteProgID;
			}
			else if (product == TCClientApp.TestExecute)
			{
				progID = TestExecuteProgID;
			}
			else
			{
				progID = null;
			}

			// Set before the lookup, so a failed attempt still records the product until a later
			// attempt overwrites it.
			_product = product;

			Type comType = Type.GetTypeFromProgID(progID);

			if (comType == null)
			{
				return false;
			}

			Guid clsid = comType.GUID;
			Guid testCompleteIID = new Guid(IID_TestComplete);
			Guid projectSuiteManagerIID = new Guid(IID_ProjectSuiteManager);

			try
			{
				// An attached instance belongs to someone else, so it must never be quit here.
				comServer = TestCompleteConnector.GetActiveObject(ref clsid, 0);
				needCallQuit = false;
			}
			catch
			{
				try
				{
					comServer = TestCompleteConnector.CoCreateInstance(ref clsid, null, (LOCAL_SERVER | INPROC_SERVER), ref testCompleteIID);
					needCallQuit = true;
				}
				catch
				{
				}
			}

			// Registered before any further call on the server, so busy rejections during the
			// licence check and manager fetch are retried; a second Register does nothing.
			MessageFilter.Register();

			if (comServer != null)
			{
				// Counted before any call that can throw, so the catch below can undo it through
				// Dispose, which decrements only when comServer is set.
				System.Threading.Interlocked.Increment(ref comObjectRefCount);

				try
				{
					comManager = (ITestCompleteCOMManager)comServer;
					baseManager = comManager.Manager;

					// On a failed licence check, only an instance started here is quit. The filter
					// is revoked, every reference taken so far is released and the connection no
					// longer counts.
					if (!CheckRegistration(baseManager, product))
					{
						System.Threading.Interlocked.Decrement(ref comObjectRefCount);
						System.Runtime.InteropServices.Marshal.ReleaseComObject(baseManager);

						baseManager = null;

						if (needCallQuit)
						{
							comManager.Quit();
						}

						MessageFilter.Revoke();

						System.Runtime.InteropServices.Marshal.ReleaseComObject(comManager);
						comManager = null;

						System.Runtime.InteropServices.Marshal.ReleaseComObject(comServer);
						comServer = null;

						return false;
					}

					integrationManager = comManager.Integration;

					ItcTestIntegrationManager itIntegrationManager = (ItcTestIntegrationManager)integrationManager;

					System.Diagnostics.Process currentProcess = System.Diagnostics.Process.GetCurrentProcess();
					// Marks this process with the integration manager; the use count raised next
					// is lowered by Dispose, which reads the returned count to decide on Quit.
					itIntegrationManager.ExcludeOpenAppProcess(currentProcess.Id);
					itIntegrationManager.IncrementUseCount();

					itIntegrationManager = null;

					// The as cast leaves the field null if the returned object lacks this
					// interface, and Initialized then reports false.
					projectSuiteManager = baseManager.get_Managers(projectSuiteManagerIID) as ItcProjectSuiteManager;

					return true;
				}
				catch
				{
					// Releases what was taken, lowers the count and quits a server started here,
					// as Dispose does; the connector can still try another product.
					Dispose(true);
					// Dispose(true) marks the object disposed; clearing the flag lets a later
					// attempt or Dispose release what it acquires.
					disposed = false;
					return false;
				}
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Dispose and the finalizer share this path. The integration use count is decremented
		/// first, so useCount is known before Quit is decided. Managers are released before
		/// comManager and comServer. Only a connection that counted lowers the count, and only the
		/// last one quits the server and revokes the filter.
		/// </summary>
		void Dispose(bool disposing)
		{
			if (!disposed)
			{
				// A connection that counted decrements the shared count; any other only reads it.
				// With two counted connectors, the first Dispose leaves 1 and last is false, and
				// the second reaches 0 and last is true.
				bool last = (comServer != null
					? System.Threading.Interlocked.Decrement(ref TestCompleteConnector.comObjectRefCount)
					: System.Threading.Volatile.Read(ref TestCompleteConnector.comObjectRefCount)) <= 0;

				// This stays 0 when there is no integration manager or DecrementUseCount throws,
				// so Quit then rests on needCallQuit and last alone.
				int useCount = 0;

				if (this.integrationManager != null)
				{
					try
					{
						ItcTestIntegrationManager itIntegrationManager = (ItcTestIntegrationManager)integrationManager;
						useCount = itIntegrationManager.DecrementUseCount();
						System.Runtime.InteropServices.Marshal.ReleaseComObject(itIntegrationManager);
						itIntegrationManager = null;
					}
					catch
					{
					}
					System.Runtime.InteropServices.Marshal.ReleaseComObject(integrationManager);
					integrationManager = null;
				}

				if (this.projectSuiteManager != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(projectSuiteManager);
					projectSuiteManager = null;
				}

				if (this.baseManager != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(baseManager);
					baseManager = null;
				}

				System.Diagnostics.Process process = null;

				if (this.comManager != null)
				{
					// Quit needs all three conditions: this connector started the server, no
					// integration user remains, and no other connector in the process still
					// counts.
					if (needCallQuit && useCount == 0 && last)
					{
						System.Diagnostics.Process[] processes = null;

						if (this._product == TCClientApp.TestComplete)
						{
							processes = System.Diagnostics.Process.GetProcessesByName(TestCompleteConsts.TestCompleteExeName);
						}
						else if (this._product == TCClientApp.TestExecute)
						{
							processes = System.Diagnostics.Process.GetProcessesByName(TestCompleteConsts.TestExecuteExeName);
						}

						// The process is kept only when exactly one runs under that name, and it
						// is captured before Quit so that its exit can be awaited.
						if (processes != null && processes.Length == 1) process = processes[0];

						comManager.Quit();
					}
					System.Runtime.InteropServices.Marshal.ReleaseComObject(comManager);
					comManager = null;
				}
				if (this.comServer != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(comServer);
					comServer = null;
				}
				// Only the last connection revokes the filter, so others keep retrying busy calls.
				if (last)
					MessageFilter.Revoke(); 

				if (process != null)
				{
					// Waits at most 90000 ms (90 seconds), after all references are released, for
					// the quit server to exit.
					process.WaitForExit(90000);
				}
			}
			// Set whether or not the block ran, so any repeated call does nothing.
			disposed = true;
		}

		public void Dispose()
		{
			Dispose(true);
			// Cleanup is already done, so the finalizer must not run it a second time.
			GC.SuppressFinalize(this);
		}

		internal bool Initialized
		{
			get
			{
				// True only when the server and all three managers were obtained; a failed
				// connection leaves them null.
				return comServer != null && baseManager != null && projectSuiteManager != null
					&& integrationManager != null;
			}
		}

		internal ITestCompleteCOMManager ComManager
		{
			get
			{
				// This and the getters below throw instead of returning null, so callers need not
				// check every manager.
				if (comManager == null)
					throw new EAQConnectorException("TestComplete unavaible");
				else
					return comManager;
			}
		}

		internal ItcIntegration IntegrationManager
		{
			get
			{
				if (integrationManager == null)
					throw new EAQConnectorException("TestComplete unavaible");
				else
					return integrationManager;
			}
		}

		internal ItcProjectSuiteManager ProjectSuiteManager
		{
			get
			{
				if (projectSuiteManager == null)
					throw new EAQConnectorException("TestComplete unavaible");
				else
					return projectSuiteManager;
			}
		}

		internal IaqBaseManager BaseManager
		{
			get
			{
				if (baseManager == null)
					throw new EAQConnectorException("TestComplete unavaible");
				else
					return baseManager;
			}
		}

		/// <summary>
		/// Returns false with a message when the file is missing, the base manager is not in
		/// msActive state, or Open fails or throws. In silent run mode the message also names the
		/// silent log path. The BaseManager state check sits outside the try block, so its
		/// EAQConnectorException reaches the caller.
		/// </summary>
		internal bool GetProjectConfig(string TCProjectFile, ref ItcTestIntegrationConfig Config, ref string ErrorString)
		{
			Config = null;
			ErrorString = "";

			if (File.Exists(TCProjectFile))
			{
				if (this.BaseManager.State != AQ_MAINMANAGER_STATE.msActive)
				{
					ErrorString = TestCompleteMessages.TCIsNotReadyOpen;
					return false;
				}

				try
				{
					if (this.ProjectSuiteManager.Open(TCProjectFile))
					{
						ItcTestIntegrationManager integrationManager = (ItcTestIntegrationManager)IntegrationManager;
						Config = integrationManager.GetTestConfig();
						return true;
					}
					else
					{
						if (this.BaseManager.RunMode == TaqRunMode.rmSilent)
						{
							ErrorString = String.Format(TestCompleteMessages.CantOpenProject_Silent,
								TCProjectFile, SilentLogPath);
						}
						else
						{
							ErrorString = String.Format(TestCompleteMessages.CantOpenProject, TCProjectFile);
						}
						return false;
					}
				}
				catch
				{
					if (this.BaseManager.RunMode == TaqRunMode.rmSilent)
					{
						ErrorString = String.Format(TestCompleteMessages.CantOpenProject_Silent,
							TCProjectFile, SilentLogPath);
					}
					else
					{
						ErrorString = String.Format(TestCompleteMessages.CantOpenProject, TCProjectFile);
					}
					return false;
				}
			}
			else
			{
				ErrorString = String.Format("File not found {0}", TCProjectFile);
				return false;
			}
		}

		//Доступ к полям
		internal bool NeedCallQuit
		{
			get
			{
				return needCallQuit;
			}
			set
			{
				// Lets a caller change whether Dispose may quit the server, for example to keep an
				// instance this connector started.
				needCallQuit = value;
			}
		}

		internal string SilentLogPath
		{
			get
			{
				string folder = this.BaseManager.ProductInfo.ProductDataFolder;
				// Adds a backslash only when one is missing, so a folder D and a folder D\ both
				// give D\Silent.log.
				if (!folder.EndsWith(@"\")) folder = folder + @"\";
				return folder + SSilentLogFileName;
			}
		}
	}

	enum TCClientApp
	{
		TestComplete,
		TestExecute
	}

	/// <summary>
	/// Register and Revoke use CoRegisterMessageFilter, which applies to the calling thread;
	/// IsInstalled keeps a second Register or an unmatched Revoke from doing anything.
	/// </summary>
	public class MessageFilter : IOleMessageFilter
	{
		[DllImport("Ole32.dll", EntryPoint = "CoRegisterMessageFilter")]
		private static extern int CoRegisterMessageFilter(IOleMessageFilter newFilter,
			out IOleMessageFilter oldFilter);

		private static bool IsInstalled = false;

		public static void Register()
		{
			if (IsInstalled) return;
			IOleMessageFilter newFilter = new MessageFilter();
			IOleMessageFilter oldFilter = null;
			// The previous filter returned in oldFilter is dropped, so Revoke installs no filter
			// rather than restoring it.
			CoRegisterMessageFilter(newFilter, out oldFilter);
			IsInstalled = true;
		}

		public static void Revoke()
		{
			if (!IsInstalled) return;
			IOleMessageFilter oldFilter = null;
			CoRegisterMessageFilter(null, out oldFilter);
			IsInstalled = false;
		}

		#region IOleMessageFilter Members

		int IOleMessageFilter.HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
		{
			// Every incoming call is accepted.
			return (int)SERVERCALL.SERVERCALL_ISHANDLED;
		}

		int IOleMessageFilter.RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
		{
			if (dwRejectType == (int)SERVERCALL.SERVERCALL_RETRYLATER)
			{
				// Retry the thread call immediately if return >=0 & <100.
				return 99;
			}
			return -1;  // Too busy; cancel call.
		}

		int IOleMessageFilter.MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
		{
			// Keeps waiting for the outgoing call and leaves pending messages to default
			// processing.
			return (int)PENDINGMSG.PENDINGMSG_WAITDEFPROCESS;
		}

		#endregion
	}

	[ComImport, Guid("00000016-0000-0000-C000-000000000046"),
	InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]

	interface IOleMessageFilter
	{
		/// <summary>
		/// PreserveSig passes these int results back to COM unchanged instead of treating them as
		/// HRESULTs.
		/// </summary>
		[PreserveSig]
		int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo);

		[PreserveSig]
		int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType);

		[PreserveSig]
		int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType);
	}
}
