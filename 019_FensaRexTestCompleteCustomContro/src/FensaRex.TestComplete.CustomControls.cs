/*
 * Provides the base classes that custom control handlers derive from, plus managed wrappers around
 * the host's COM interfaces. BaseActionsProvider and BaseRecordingProvider each have a private
 * initialize method that asks the subclass to AcceptControl and then attaches to the control or
 * its events. Each also has a private dispose method that detaches and releases COM references.
 * Initialization must come first: until then, the parameter provider, log, action and event source
 * references are empty. Recording flows from CreateEvent, through SetData calls keyed by the GUIDs
 * in RecordingEventDataType, to RecordEvent, which hands the COM event to the event source and
 * releases it. GUIDs cross the COM boundary as braced strings built by Utilities.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;

using FensaRex.TestComplete.CustomControls.InteropInterfaces;

namespace FensaRex.TestComplete.CustomControls
{

// This attribute should be applied to methods, properties and fields of a custom class
// which should be accessible from CustomControl object by API functions.
// Pass a group name to the constructor to specify members as one group.
[ AttributeUsage(AttributeTargets.Property | AttributeTargets.Method | AttributeTargets.Field) ]
public sealed class AccessibleMemberAttribute : Attribute
{
	public AccessibleMemberAttribute()
	{
	}

	public AccessibleMemberAttribute(string groupName)
	{
		this.groupName = groupName;
	}

	/// <summary>
	/// Returns the group name, or null when the parameterless constructor was used, so members with
	/// no group yield null.
	/// </summary>
	public override string ToString()
	{
		return groupName;
	}

	private string groupName = null;
};

/// <summary>
/// Subclasses override AcceptControl, AttachToControl and DetachFromControl, and reach the host
/// through Log, StdActions and GetParameter. Log and StdActions only work between a successful
/// InitializeActionsProvider and DisposeActionsProvider.
/// </summary>
public class BaseActionsProvider
{
	/// <summary>
	/// Fresh proxies are created on every call with no provider set, so if AcceptControl returns
	/// false, Log and StdActions exist but throw InvalidOperationException when used. The parameter
	/// provider is stored before AcceptControl, so GetParameter already works inside AcceptControl
	/// and AttachToControl.
	/// </summary>
	private bool InitializeActionsProvider(
		Object control,
		[MarshalAs(UnmanagedType.Interface)] ItcCustomControlParametersProvider parametersProvider,
		ILogProvider log,
		IStdActionsProvider stdActions)
	{
		__isControlAccepted = false;
		__parametersProvider = parametersProvider;
		__log = new LogProviderProxy();
		__stdActions = new StdActionsProviderProxy();

		if (AcceptControl(control)) {
			AttachToControl(control);
			__isControlAccepted = true;
			// The real log and action providers are wired in only after AttachToControl returns,
			// so any use of Log or StdActions inside AttachToControl throws
			// InvalidOperationException.
			__log.SetProvider(log);
			__stdActions.SetProvider(stdActions);
			return true;
		}
		
		// A rejected control still goes through the dispose path so the COM parameter provider is
		// released. DetachFromControl is skipped there because the accepted flag is still false.
		DisposeActionsProvider();
		return false;
	}
	
	/// <summary>
	/// The proxies' providers are cleared before DetachFromControl runs, so Log and StdActions
	/// throw if used during detach.
	/// </summary>
	private void DisposeActionsProvider()
	{
		if (__isControlAccepted) {
			__log.SetProvider(null);
			__stdActions.SetProvider(null);
			DetachFromControl();
		}
		if (__parametersProvider != null) {
			// ReleaseComObject is applied only to runtime-callable wrappers, because it throws for
			// a plain managed object; a managed implementation is just dropped.
			if (System.Runtime.InteropServices.Marshal.IsComObject(__parametersProvider))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(__parametersProvider);
			__parametersProvider = null;
		}
	}

	protected ILogProvider Log
	{
		get { return __log; }
	}
	
	protected IStdActionsProvider StdActions
	{
		get { return __stdActions; }
	}
	
	/// <summary>
	/// Returns null before initialization or after dispose; otherwise it returns the host's value
	/// for the named parameter.
	/// </summary>
	public string GetParameter(string ParameterName)
	{
		if (__parametersProvider != null)
			return __parametersProvider.GetParameter(ParameterName);
		else
			return null;
	}
	
	
	/// <summary>
	/// The default accepts every control. Override it to return false for controls this provider
	/// cannot handle, which leaves the provider uninitialized.
	/// </summary>
	public virtual bool AcceptControl(Object control)
	{
		return true;
	}
	

	public virtual void AttachToControl(Object control)
	{
	}
	public virtual void DetachFromControl()
	{
	}
	
	private ItcCustomControlParametersProvider __parametersProvider = null;
	
	private LogProviderProxy __log = null;
	
	private StdActionsProviderProxy __stdActions = null;
	
	private bool __isControlAccepted = false;
};

/// <summary>
/// Subclasses override AcceptControl, AttachToControlEvents and DetachFromControlEvents. From their
/// event handlers they report user actions with RecordMethodCall, RecordPropertySet or the
/// FilterStd methods.
/// </summary>
public class BaseRecordingProvider
{
	/// <summary>
	/// The Object parameters are cast to the COM interfaces. A null passes through as null, but an
	/// object of another type throws InvalidCastException out of this method, because these casts
	/// sit outside the try block.
	/// </summary>
	private bool InitializeRecordingProvider(
		Object control,
		[MarshalAs(UnmanagedType.Interface)] Object parameterProvider,
		[MarshalAs(UnmanagedType.Interface)] Object eventSource,
		[MarshalAs(UnmanagedType.BStr)] string controlHookObjectKey)
	{
		// The flag is set to true before attaching so that, if AttachToControlEvents throws, the
		// dispose call below runs DetachFromControlEvents to undo a partial attach.
		isControlAccepted = true;
		__parametersProvider = (ItcCustomControlParametersProvider) parameterProvider;

		if (AcceptControl(control)) {
			__control = control;
			__eventSource = (ItcCustomControlsEventSource) eventSource;
			__controlHookObjectKey = controlHookObjectKey;
			try{
				AttachToControlEvents(control);
			}catch{
				// Any exception from attaching is swallowed and reported only as a false result,
				// after all references have been released.
				DisposeRecordingProvider();
				isControlAccepted = false;
				return false;
			}
			return true;
		}
		
		// The flag is cleared before disposing so DetachFromControlEvents is not called for a
		// control that was never attached.
		isControlAccepted = false;
		
		DisposeRecordingProvider();
		return false;
	}
	
	private void DisposeRecordingProvider()
	{
		if (isControlAccepted) {
			// Exceptions from detaching are ignored so that the COM references below are still
			// released.
			try{
				DetachFromControlEvents();
			}catch{
			};
			isControlAccepted = false;
		}
		if (__eventSource != null) {
			if (System.Runtime.InteropServices.Marshal.IsComObject(__eventSource))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(__eventSource);
			__eventSource = null;
		}
		__control = null;
		if (__parametersProvider != null) {
			if (System.Runtime.InteropServices.Marshal.IsComObject(__parametersProvider))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(__parametersProvider);
			__parametersProvider = null;
		}
	}
	
	
	public string GetParameter(string ParameterName)
	{
		if (__parametersProvider != null)
			return __parametersProvider.GetParameter(ParameterName);
		else
			return null;
	}
	
	
	public virtual bool AcceptControl(Object control)
	{
		return true;
	}
	
	/// <summary>
	/// Always returns a RecordingEvent, never null. When there is no event source or no recording
	/// in progress, it wraps null: SetData calls on it are then ignored and RecordEvent returns
	/// false. The event type GUID is sent as a braced string.
	/// </summary>
	public IRecordingEvent CreateEvent(Guid EventType)
	{
		ItcCustomControlRecordingEvent tcEvent = null;
		if (__eventSource != null && __eventSource.IsRecordingInProgress() == true)
			tcEvent = (ItcCustomControlRecordingEvent)__eventSource.CreateRecordingEvent(Utilities.GuidToString(EventType));
		return new RecordingEvent(tcEvent);
	}
	
	private void DisposeEvent(IRecordingEvent recordingEvent)
	{
		if (recordingEvent is IRecordingEventInternal) {
			IRecordingEventInternal recordingEventInternal = recordingEvent as IRecordingEventInternal;
			recordingEventInternal.DisposeRecordingEvent();
		}
	}
	
	/// <summary>
	/// Hands the wrapped COM event, together with the accepted control and its hook key, to the
	/// event source and returns the source's answer. The COM event is released right after, so a
	/// second RecordEvent with the same object returns false.
	/// </summary>
	public bool RecordEvent(IRecordingEvent recordingEvent)
	{
		if (recordingEvent == null)
			return false;
		if (__eventSource == null)
			return false;
		if (recordingEvent is IRecordingEventInternal) {
			ItcCustomControlRecordingEvent tcEvent = ((IRecordingEventInternal)recordingEvent).GetEvent();
			if (tcEvent != null) {
				bool result = __eventSource.ProcessRecordingEvent(tcEvent, __control, __controlHookObjectKey);
				DisposeEvent(recordingEvent);				
				return result;
			}
			else {
				return false;
			}
		}
		else {
			return false;
		}
	}
	
	
	/// <summary>
	/// Builds a method-call event holding the member name plus one entry per argument, keyed by
	/// position. For RecordMethodCall("Select", 2, "x"), the event holds the name, 2 under
	/// CC_Argument(0) and "x" under CC_Argument(1). Passing a single null literal for args makes
	/// the array itself null, so no arguments are stored.
	/// </summary>
	public bool RecordMethodCall(string name, params Object[] args)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_CallMethodEvent);
		if (recordingEvent == null)
			return false;
		
		recordingEvent.SetData(RecordingEventDataType.CC_MemberName, name);
		
		if (args != null)
			for ( uint i = 0; i < args.Length; i++)
				recordingEvent.SetData(RecordingEventDataType.CC_Argument(i), args[i]);

		return RecordEvent(recordingEvent);
	}
	
	
	/// <summary>
	/// Works like RecordMethodCall but also stores the new value under CC_PropertyValue. Any extra
	/// args are numbered from 0 in the same way.
	/// </summary>
	public bool RecordPropertySet(string name, Object value, params Object[] args)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_SetPropertyEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_MemberName, name);
		recordingEvent.SetData(RecordingEventDataType.CC_PropertyValue, value);

		if (args != null)
			for ( uint i = 0; i < args.Length; i++)
				recordingEvent.SetData(RecordingEventDataType.CC_Argument(i), args[i]);

		return RecordEvent(recordingEvent);
	}
	
	
	/// <summary>
	/// Each FilterStd method sends a CC_FilterEvent. They share that event type and differ only in
	/// which keys they set: a button mask and a count, or, for keys and the wheel, only a count.
	/// </summary>
	public bool FilterStdClicks(MouseButton mouseButtons, uint clickCount)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_FilterEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_FilteredClickButtons, mouseButtons);
		recordingEvent.SetData(RecordingEventDataType.CC_FilteredClickCount, clickCount);
		return RecordEvent(recordingEvent);		
	}
	
	
	public bool FilterStdDblClicks(MouseButton mouseButtons, uint clickCount)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_FilterEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_FilteredDblClickButtons, mouseButtons);
		recordingEvent.SetData(RecordingEventDataType.CC_FilteredDblClickCount, clickCount);
		return RecordEvent(recordingEvent);		
	}
	
	
	public bool FilterStdDrags(MouseButton mouseButtons, uint clickCount)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_FilterEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_FilteredDragButtons, mouseButtons);
		// The count is stored under CC_FilteredDragCount even though the parameter is named
		// clickCount.
		recordingEvent.SetData(RecordingEventDataType.CC_FilteredDragCount, clickCount);
		return RecordEvent(recordingEvent);		
	}
	
	
	public bool FilterStdKeys(uint keysCount)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_FilterEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_FilterKeysCount, keysCount);
		return RecordEvent(recordingEvent);	
	}

	
	public bool FilterStdMouseWheel(uint wheelCount)
	{
		IRecordingEvent recordingEvent = CreateEvent(RecordingEventType.CC_FilterEvent);
		if (recordingEvent == null)
			return false;

		recordingEvent.SetData(RecordingEventDataType.CC_FilteredWheelCount, wheelCount);
		return RecordEvent(recordingEvent);				
	}

	public virtual void AttachToControlEvents(Object control)
	{
	}
	public virtual void DetachFromControlEvents()
	{
	}
	
	/// <summary>
	/// __control and __controlHookObjectKey are set only when the control is accepted, and both are
	/// passed with every event to ProcessRecordingEvent.
	/// </summary>
	private Object __control = null;
	
	private string __controlHookObjectKey = null;
	
	private ItcCustomControlsEventSource __eventSource = null;
	
	private ItcCustomControlParametersProvider __parametersProvider = null;
	
	private bool isControlAccepted = false;
};

/// <summary>
/// Adapts the COM log provider to ILogProvider by converting the priority enum to its integer
/// value; for example, pmNormal becomes 300. With no COM provider, every call is silently ignored.
/// </summary>
internal sealed class LogProvider : ILogProvider
{
	private ItcCustomControlsLogProvider tcLogProvider = null;
	
	public LogProvider([MarshalAs(UnmanagedType.Interface)] Object tcLogProvider)
	{
		this.tcLogProvider = (ItcCustomControlsLogProvider)tcLogProvider;
	}
	
	/// <summary>
	/// Releases the COM reference; after this, all the log methods do nothing.
	/// </summary>
	private void DisposeLogProvider()
	{
		if (tcLogProvider != null) {
			if (System.Runtime.InteropServices.Marshal.IsComObject(tcLogProvider))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(tcLogProvider);
			tcLogProvider = null;
		}
	}
		
	public void Event(String message, String description, LogMessagePriority priority)
	{
		if (tcLogProvider != null)
			tcLogProvider.Event(message, description, (int)priority);
	}
	
	public void Message(String message, String description, LogMessagePriority priority)
	{
		if (tcLogProvider != null)
			tcLogProvider.Message(message, description, (int)priority);
	}
	
	public void Warning(String message, String description, LogMessagePriority priority)
	{
		if (tcLogProvider != null)
			tcLogProvider.Warning(message, description, (int)priority);
	}
	
	public void Error(String message, String description, LogMessagePriority priority)
	{
		if (tcLogProvider != null)
			tcLogProvider.Error(message, description, (int)priority);
	}
};

/// <summary>
/// Sits between the base class and the real log provider so that the provider can be set and
/// cleared. Unlike LogProvider, it throws InvalidOperationException when no provider is set instead
/// of ignoring the call.
/// </summary>
internal class LogProviderProxy : ILogProvider
{
	internal void SetProvider(ILogProvider provider)
	{
		this.provider = provider;
	}
		
	public void Event(String message, String description, LogMessagePriority priority)
	{
		CheckProvider();
		provider.Event(message, description, priority);
	}
	
	public void Message(String message, String description, LogMessagePriority priority)
	{
		CheckProvider();
		provider.Message(message, description, priority);
	}
	
	public void Warning(String message, String description, LogMessagePriority priority)
	{
		CheckProvider();
		provider.Warning(message, description, priority);
	}

	public void Error(String message, String description, LogMessagePriority priority)
	{
		CheckProvider();
		provider.Error(message, description, priority);
	}

	private void CheckProvider()
	{	
		if (provider == null) {
			throw new InvalidOperationException();
		}
	}

	private ILogProvider provider = null;
};

/// <summary>
/// Event type identifiers passed to CreateEvent. They reach the host as braced GUID strings.
/// </summary>
internal sealed class RecordingEventType
{
	public static readonly Guid CC_SetPropertyEvent = new Guid("4D3A6C10-8E2B-4F7A-9B51-2C6E0A1D7F01");
	public static readonly Guid CC_CallMethodEvent = new Guid("4D3A6C11-8E2B-4F7A-9B51-2C6E0A1D7F01");
	public static readonly Guid CC_FilterEvent = new Guid("4D3A6C12-8E2B-4F7A-9B51-2C6E0A1D7F01");
};

/// <summary>
/// Keys for the data stored in a recording event. The argument keys differ only in their first
/// group, and CC_Argument relies on that.
/// </summary>
internal sealed class RecordingEventDataType
{
	// Custom control actions data types
	public static readonly Guid CC_MemberName = new Guid("7B1E2F30-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_PropertyValue = new Guid("7B1E2F31-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument0 = new Guid("7B1E2F40-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument1 = new Guid("7B1E2F41-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument2 = new Guid("7B1E2F42-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument3 = new Guid("7B1E2F43-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument4 = new Guid("7B1E2F44-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_Argument5 = new Guid("7B1E2F45-5C4D-4A6B-8E9F-0A1B2C3D4E50");

	// Filter actions data types
	public static readonly Guid CC_FilterKeysCount = new Guid("7B1E2F60-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredClickCount = new Guid("7B1E2F61-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredClickButtons = new Guid("7B1E2F62-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredDblClickCount = new Guid("7B1E2F63-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredDblClickButtons = new Guid("7B1E2F64-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredDragCount = new Guid("7B1E2F65-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredDragButtons = new Guid("7B1E2F66-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	public static readonly Guid CC_FilteredWheelCount = new Guid("7B1E2F67-5C4D-4A6B-8E9F-0A1B2C3D4E50");
	
	
	/// <summary>
	/// Derives the key for argument number index by adding index to the first 32-bit field of
	/// CC_Argument0. ToByteArray stores that field and the next two little-endian, so the bytes are
	/// reassembled, the first field is incremented, and the Guid is rebuilt with the remaining
	/// bytes unchanged. For index 3, the first group goes from 7B1E2F40 to 7B1E2F43, which equals
	/// CC_Argument3.
	/// </summary>
	public static Guid CC_Argument(uint index)
	{
		byte[] d = CC_Argument0.ToByteArray();
		uint Data1 = d[0] | (UInt32)d[1] << 8 | (UInt32)d[2] << 16 |(UInt32)d[3] << 24;
		ushort Data2 = (ushort)(d[4] | d[5] << 8);
		ushort Data3 = (ushort)(d[6] | d[7] << 8);
		Data1 += index;
		return new Guid(Data1, Data2, Data3, d[8], d[9], d[10], d[11], d[12], d[13], d[14], d[15]);
	}
};

/// <summary>
/// Wraps one COM recording event. If the wrapped event is null, SetData does nothing and GetData
/// returns false with null data. RecordEvent releases the wrapped event through
/// DisposeRecordingEvent once it has been processed.
/// </summary>
internal sealed class RecordingEvent : IRecordingEvent, IRecordingEventInternal
{
	private ItcCustomControlRecordingEvent tcEvent = null;
	
	internal RecordingEvent(ItcCustomControlRecordingEvent tcEvent)
	{
		this.tcEvent = tcEvent;
	}
	
	public void SetData(Guid dataType, Object data)
	{
		if (tcEvent != null)
			tcEvent.SetData(Utilities.GuidToString(dataType), data);
	}
	
	public bool GetData(Guid dataType, out Object data)
	{
		if (tcEvent != null)
			return tcEvent.GetData(Utilities.GuidToString(dataType), out data);
		data = null;
		return false;
	}

	public ItcCustomControlRecordingEvent GetEvent()
	{
		return tcEvent;
	}

	public void DisposeRecordingEvent()
	{
		if (tcEvent != null) {
			if (System.Runtime.InteropServices.Marshal.IsComObject(tcEvent))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(tcEvent);
			tcEvent = null;
		}
	}
};

public enum LogMessagePriority
{
	pmLowest = 100,
	pmLower = 200,
	pmNormal = 300,
	pmHigher = 400,
	pmHighest = 500
};

/// <summary>
/// The flag values combine by bitwise OR; for example, skShift | skCtrl is 24576, and that integer
/// is what the host receives.
/// </summary>
[FlagsAttribute]
public enum ShiftKey
{
	skNoShift = 0,
	skShift = 8192,
	skCtrl = 16384,
	skAlt = 32768
}

/// <summary>
/// mbAll is the union of the three buttons: 0x1 | 0x2 | 0x10 = 0x13.
/// </summary>
[FlagsAttribute]
public enum MouseButton
{
	mbLeft = 1,
	mbRight = 2,
	mbMiddle = 0x10,
	mbAll = 0x13
};

/// <summary>
/// Forwards actions to the COM provider with the enum arguments converted to int. Every call does
/// nothing when no COM provider is held.
/// </summary>
internal sealed class StdActionsProvider : IStdActionsProvider
{
	private ItcCustomControlsStdActionsProvider tcStdActionsProvider = null;
	
	public StdActionsProvider([MarshalAs(UnmanagedType.Interface)] Object tcStdActionsProvider)
	{
		this.tcStdActionsProvider = (ItcCustomControlsStdActionsProvider)tcStdActionsProvider;
	}
	
	private void DisposeStdActionsProvider()
	{
		if (tcStdActionsProvider != null) {
			if (System.Runtime.InteropServices.Marshal.IsComObject(tcStdActionsProvider))
				System.Runtime.InteropServices.Marshal.ReleaseComObject(tcStdActionsProvider);
			tcStdActionsProvider = null;
		}
	}
	
	public void Click(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.Click(screenX, screenY, (int)mouseButton, (int)shiftKey);
	}
	
	public void DblClick(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.DblClick(screenX, screenY, (int)mouseButton, (int)shiftKey);
	}
	
	public void Drag(int screenX, int screenY, int toX, int toY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.Drag(screenX, screenY, toX, toY, (int)mouseButton, (int)shiftKey);
	}
	
	public void Keys(string keys)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.Keys(keys);
	}
	
	public void HoverMouse(int screenX, int screenY)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.HoverMouse(screenX, screenY);
	}
	
	public void MouseWheel(int delta, ShiftKey shiftKey)
	{
		if (tcStdActionsProvider != null)
			tcStdActionsProvider.MouseWheel(delta, (int)shiftKey);
	}
};

/// <summary>
/// Like LogProviderProxy, this throws InvalidOperationException until a provider is set, and again
/// after it is cleared.
/// </summary>
internal class StdActionsProviderProxy : IStdActionsProvider
{
	internal void SetProvider(IStdActionsProvider provider)
	{
		this.provider = provider;
	}
	
	public void Click(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		CheckProvider();
		provider.Click(screenX, screenY, mouseButton, shiftKey);
	}
	
	public void DblClick(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		CheckProvider();
		provider.DblClick(screenX, screenY, mouseButton, shiftKey);
	}
	
	public void Drag(int screenX, int screenY, int toX, int toY, MouseButton mouseButton, ShiftKey shiftKey)
	{
		CheckProvider();
		provider.Drag(screenX, screenY, toX, toY, mouseButton, shiftKey);
	}
	
	public void Keys(string keys)
	{
		CheckProvider();
		provider.Keys(keys);
	}
	
	public void HoverMouse(int screenX, int screenY)
	{
		CheckProvider();
		provider.HoverMouse(screenX, screenY);
	}
	
	public void MouseWheel(int delta, ShiftKey shiftKey)
	{
		CheckProvider();
		provider.MouseWheel(delta, shiftKey);
	}
	
	private void CheckProvider()
	{
		if (provider == null)
			throw new InvalidOperationException();
	}
	
	private IStdActionsProvider provider = null;
};

internal class Utilities
{
	/// <summary>
	/// Guid.ToString() gives the hyphenated lowercase form without braces, so braces are added
	/// around it, giving {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}. A string that already starts with
	/// a brace is kept as is.
	/// </summary>
	public static string GuidToString(Guid guid)
	{
		string guidString = guid.ToString();
		if (guidString[0] != '{')
			guidString = "{" + guidString + "}";
		return guidString;
	}
};

} // namespace FensaRex.TestComplete.CustomControls
