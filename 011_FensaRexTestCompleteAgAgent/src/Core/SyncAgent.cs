/*
 * Runs delegates on the UI dispatcher thread and waits for the result with a timeout. The
 * dispatcher comes from the object if it is a DependencyObject, and from the current Deployment
 * otherwise. When the caller already has access, or no dispatcher exists, the delegate runs
 * inline. Otherwise a DelegateExecution is queued through BeginInvoke, and the caller blocks until
 * the call starts and then until it completes, rethrowing any exception it raised.
 */
using System;
using System.Threading;
using System.Windows;
using System.Windows.Threading;

namespace FensaRex.TestComplete.AgAgent.Core
{
	public class SyncAgent
	{
		private delegate void DoSyncInvokeDelegate( DelegateExecution execution );

		private static DoSyncInvokeDelegate doSyncInvoke = new DoSyncInvokeDelegate( DoSyncInvoke );

		private static void DoSyncInvoke( DelegateExecution execution )
		{
			execution.Start();
		}

		internal static bool IsSyncObject( object syncObject )
		{
			return GetDirectDispatcher( syncObject ) != null;
		}

		static Dispatcher GetDirectDispatcher( object syncObject )
		{
			Dispatcher dispatcher = null;
			if( syncObject is DependencyObject )
				dispatcher = ( syncObject as DependencyObject ).Dispatcher;
			return dispatcher;
		}

		static Dispatcher GetStaticDispatcher()
		{
			Dispatcher dispatcher = null;
			Deployment deployment = Deployment.Current;
			if( deployment != null )
				dispatcher = deployment.Dispatcher;
			return dispatcher;
		}

		static Dispatcher GetDispatcher( object syncObject )
		{
			Dispatcher dispatcher = GetDirectDispatcher( syncObject );
			if( dispatcher == null )
				dispatcher = GetStaticDispatcher();
			return dispatcher;
		}

		static Boolean NeedSyncInvokeViaDispatcher( Dispatcher dispatcher )
		{
			// A null dispatcher leaves nowhere to marshal to, so the call is treated as not
			// needing sync.
			return dispatcher != null && !dispatcher.CheckAccess();
		}

		internal static bool NeedSyncInvoke( object syncObject )
		{
			Dispatcher dispatcher = GetDispatcher( syncObject );
			return NeedSyncInvokeViaDispatcher( dispatcher );
		}

		internal class SyncInvokeResult
		{
			/// <summary>
			/// Distinguishes a timeout from a call that returned null.
			/// </summary>
			bool timeouted;
			object retval;

			internal static SyncInvokeResult CreateTimeouted()
			{
				SyncInvokeResult retval = new SyncInvokeResult();
				retval.timeouted = true;
				retval.retval = null;
				return retval;
			}
			internal static SyncInvokeResult CreateNonTimeouted( object retval )
			{
				SyncInvokeResult sir = new SyncInvokeResult();
				sir.timeouted = false;
				sir.retval = retval;
				return sir;
			}
			internal bool Timeouted { get { return timeouted; } }
			internal object Retval { get { return retval; } }
		}

		/// <summary>
		/// In milliseconds, passed on to WaitOne.
		/// </summary>
		const UInt32 defaultTimeout = 1000;
		internal static object SyncInvokeSmallTimeout( object syncObject, Delegate toCall, params object[] args )
		{
			SyncInvokeResult retval = SyncInvoke( syncObject, toCall, args, defaultTimeout );
			// A timeout and a null result both come back as null, so callers cannot tell them
			// apart.
			if( retval.Timeouted ) return null;
			return retval.Retval;
		}

		internal static SyncInvokeResult SyncInvoke( object syncObject, Delegate toCall, object[] args, uint timeout )
		{
			Dispatcher syncDispatcher = GetDispatcher( syncObject );
			Boolean sync = NeedSyncInvokeViaDispatcher( syncDispatcher );
			if( !sync )
				return SyncInvokeResult.CreateNonTimeouted( toCall.DynamicInvoke( args ) );

			// Disposed on return, which closes its two wait handles.
			using DelegateExecution de = new DelegateExecution( toCall, args );

			syncDispatcher.BeginInvoke( doSyncInvoke, de );
			// Yields the rest of the time slice, giving the dispatcher thread a chance to pick up
			// the queued call.
			Thread.Sleep( 0 );

			// The timeout bounds only the wait for the call to start; once it has started, the
			// caller waits for completion without limit.
			if( de.WaitStarted( timeout ) )
			{
				de.WaitForCompletion();
				if( de.Exception != null )
					throw de.Exception;
				return SyncInvokeResult.CreateNonTimeouted( de.Retval );
			}
			// Cancels a call still queued; Start checks toCall under the same lock, so either it
			// runs fully or not at all. One that started meanwhile has finished once Stop returns,
			// and its result counts.
			de.Stop();
			// A zero wait checks the started flag without blocking.
			if( de.WaitStarted( 0 ) )
			{
				if( de.Exception != null )
					throw de.Exception;
				return SyncInvokeResult.CreateNonTimeouted( de.Retval );
			}
			return SyncInvokeResult.CreateTimeouted();
		}

		private class DelegateExecution : IDisposable
		{
			private Delegate toCall;
			private object[] args;
			private object retval;
			private Exception exception;
			private ManualResetEvent startedFlag;
			private ManualResetEvent completedFlag;

			internal DelegateExecution( Delegate toCall, object[] args )
			{
				this.toCall = toCall;
				this.args = args;
				this.retval = null;
				this.exception = null;
				this.startedFlag = new ManualResetEvent( false );
				this.completedFlag = new ManualResetEvent( false );
			}

			internal object Retval
			{
				get { return retval; }
			}
			internal Exception Exception
			{
				get { return exception; }
			}

			/// <summary>
			/// Holding the lock for the whole call is what lets Stop wait out a running call. The
			/// started flag is set first so a waiting caller can move on to waiting for completion.
			/// </summary>
			internal void Start()
			{
				lock( this )
				{
					if( toCall != null )
					{
						startedFlag.Set();
						exception = null;
						try
						{
							retval = toCall.DynamicInvoke( args );
						}
						catch( Exception e )
						{
							exception = e;
						}
						completedFlag.Set();
					}
				}
			}

			internal bool WaitStarted( uint timeout )
			{
				// The uint is cast to int; with defaultTimeout this waits up to 1000 ms.
				return startedFlag.WaitOne( ( int )timeout );
			}

			internal void WaitForCompletion()
			{
				completedFlag.WaitOne();
			}

			internal void Stop()
			{
				lock( this )
				{
					toCall = null;
					args = null;
				}
			}

			public void Dispose()
			{
				startedFlag.Close();
				completedFlag.Close();
			}
		}
	}
}
