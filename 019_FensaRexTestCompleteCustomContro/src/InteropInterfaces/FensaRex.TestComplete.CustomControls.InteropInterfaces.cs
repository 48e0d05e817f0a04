using System;
using System.Runtime.InteropServices;
using System.Security;


namespace FensaRex.TestComplete.CustomControls.InteropInterfaces
{

/// <summary>
/// Late-bound through IDispatch, so members are called by name, not by vtable order.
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

[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("278A2AFA-1B04-43af-A419-6E87E13349F3")]
public interface ItcCustomControlsEventSource
{
	/// <summary>
	/// The event comes back as a VARIANT and is cast to ItcCustomControlRecordingEvent by the
	/// caller. It holds nothing unless recording is in progress.
	/// </summary>
	[return: MarshalAs(UnmanagedType.Struct)]
	Object CreateRecordingEvent([In, MarshalAs(UnmanagedType.BStr)] string EventType);
	/// <summary>
	/// The control and its hook key tell the tool which object the recorded step belongs to.
	/// </summary>
	bool ProcessRecordingEvent([MarshalAs(UnmanagedType.Interface)] ItcCustomControlRecordingEvent RecordingEvent, [MarshalAs(UnmanagedType.Interface)] Object CustomControl, [MarshalAs(UnmanagedType.BStr)] string ControlHookObjectKey);
	bool IsRecordingInProgress();
}

[ComImport, 
 SuppressUnmanagedCodeSecurityAttribute, 
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch), 
 Guid("2B233560-D23D-4a29-94D2-0999D37F3AFB")]
public interface ItcCustomControlsStdActionsProvider
{
	/// <summary>
	/// Buttons and shift state are passed as the raw integer values of MouseButton and ShiftKey.
	/// </summary>
	void Click([In] int screenX, [In] int screenY, [In] int mouseButton, [In] int shiftKey);
	void DblClick([In] int screenX, [In] int screenY, [In] int mouseButton, [In] int shiftKey);
	void Drag([In] int screenX, [In] int screenY, [In] int toX, [In] int toY, [In] int mouseButton, [In] int shiftKey);
	void Keys([In, MarshalAs(UnmanagedType.BStr)] string keys);
	void HoverMouse([In] int screenX, [In] int screenY);
	void MouseWheel([In] int delta, [In] int shiftKey);
}

} // namespace FensaRex.TestComplete.CustomControls.InteropInterfaces
