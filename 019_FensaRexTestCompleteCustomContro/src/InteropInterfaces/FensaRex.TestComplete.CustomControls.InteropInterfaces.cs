/*
 * Declares the COM dispatch interfaces through which the managed classes reach the host: reading
 * named parameters, creating and submitting recording events, performing standard mouse and
 * keyboard actions, and writing to the log. Strings cross as BSTRs, untyped values as VARIANTs,
 * and the managed enums as plain integers. The managed wrappers cast the Object references they
 * receive to these interfaces.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;


namespace FensaRex.TestComplete.CustomControls.InteropInterfaces
{

/// <summary>
/// GetParameter takes and returns a BSTR. The GetParameter methods of both base classes forward to
/// it and return null instead when no provider is held.
/// </summary>
[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("2CB8BA87-E5EE-4B98-B94F-BCBB0878E9E8")]
public interface ItcCustomControlParametersProvider
{
	[return: MarshalAs(UnmanagedType.BStr)]
	string GetParameter([In, MarshalAs(UnmanagedType.BStr)] string ParameterName);
}

/// <summary>
/// The event source creates events from a braced GUID type string. ProcessRecordingEvent consumes
/// each event together with the control object and its hook key.
/// </summary>
[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("278A2AFA-1B04-43af-A419-6E87E13349F3")]
public interface ItcCustomControlsEventSource
{
	/// <summary>
	/// Returned as a VARIANT holding the event object, which CreateEvent casts to
	/// ItcCustomControlRecordingEvent.
	/// </summary>
	[return: MarshalAs(UnmanagedType.Struct)]
	Object CreateRecordingEvent([In, MarshalAs(UnmanagedType.BStr)] string EventType);
	bool ProcessRecordingEvent([MarshalAs(UnmanagedType.Interface)] ItcCustomControlRecordingEvent RecordingEvent, [MarshalAs(UnmanagedType.Interface)] Object CustomControl, [MarshalAs(UnmanagedType.BStr)] string ControlHookObjectKey);
	bool IsRecordingInProgress();
}

/// <summary>
/// Mouse buttons and shift keys arrive as the integer flag values of MouseButton and ShiftKey.
/// </summary>
[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("2B233560-D23D-4a29-94D2-0999D37F3AFB")]
public interface ItcCustomControlsStdActionsProvider
{
	void Click([In] int screenX, [In] int screenY, [In] int mouseButton, [In] int shiftKey);
	void DblClick([In] int screenX, [In] int screenY, [In] int mouseButton, [In] int shiftKey);
	void Drag([In] int screenX, [In] int screenY, [In] int toX, [In] int toY, [In] int mouseButton, [In] int shiftKey);
	void Keys([In, MarshalAs(UnmanagedType.BStr)] string keys);
	void HoverMouse([In] int screenX, [In] int screenY);
	void MouseWheel([In] int delta, [In] int shiftKey);
}

/// <summary>
/// Data is keyed by braced GUID strings built from RecordingEventDataType, and values are passed as
/// VARIANTs. GetData returns a bool and hands the value back through an out VARIANT.
/// </summary>
[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("5E0C8B52-3F71-4D2A-A6E4-91B07C2D3F18")]
public interface ItcCustomControlRecordingEvent
{
	void SetData([In, MarshalAs(UnmanagedType.BStr)] string Key, [In, MarshalAs(UnmanagedType.Struct)] Object Value);
	bool GetData([In, MarshalAs(UnmanagedType.BStr)] string Key, [MarshalAs(UnmanagedType.Struct)] out Object Value);
}

/// <summary>
/// Priorities are passed as the raw integer values of LogMessagePriority.
/// </summary>
[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("6A9D4E13-0B27-4C85-B3F6-2E8A51C70D94")]
public interface ItcCustomControlsLogProvider
{
	void Event([In, MarshalAs(UnmanagedType.BStr)] string message, [In, MarshalAs(UnmanagedType.BStr)] string description, [In] int priority);
	void Message([In, MarshalAs(UnmanagedType.BStr)] string message, [In, MarshalAs(UnmanagedType.BStr)] string description, [In] int priority);
	void Warning([In, MarshalAs(UnmanagedType.BStr)] string message, [In, MarshalAs(UnmanagedType.BStr)] string description, [In] int priority);
	void Error([In, MarshalAs(UnmanagedType.BStr)] string message, [In, MarshalAs(UnmanagedType.BStr)] string description, [In] int priority);
}

} // namespace FensaRex.TestComplete.CustomControls.InteropInterfaces
