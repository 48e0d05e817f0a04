/*
 * Declares the contracts a custom control handler works through: logging with a priority, mouse
 * and keyboard actions at screen coordinates, and recording events that carry data keyed by GUID.
 * The internal contract lets recording code reach and release the COM event that sits behind an
 * IRecordingEvent.
 */
using System;

namespace FensaRex.TestComplete.CustomControls
{

public interface ILogProvider
{
	void Event(String message, String description, LogMessagePriority priority);
	void Message(String message, String description, LogMessagePriority priority);
	void Warning(String message, String description, LogMessagePriority priority);
	void Error(String message, String description, LogMessagePriority priority);
}

public interface IRecordingEvent
{
	void SetData(Guid dataType, Object data);
	bool GetData(Guid dataType, out Object data);
}

public interface IStdActionsProvider
{
	void Click(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey);
	void DblClick(int screenX, int screenY, MouseButton mouseButton, ShiftKey shiftKey);
	void Drag(int screenX, int screenY, int toX, int toY, MouseButton mouseButton, ShiftKey shiftKey);
	void Keys(string keys);
	void HoverMouse(int screenX, int screenY);
	void MouseWheel(int delta, ShiftKey shiftKey);
}

/// <summary>
/// RecordingEvent implements this interface. RecordEvent checks for it and returns false for any
/// IRecordingEvent that lacks it.
/// </summary>
internal interface IRecordingEventInternal
{
	FensaRex.TestComplete.CustomControls.InteropInterfaces.ItcCustomControlRecordingEvent GetEvent();
	void DisposeRecordingEvent();
}

} // namespace FensaRex.TestComplete.CustomControls
