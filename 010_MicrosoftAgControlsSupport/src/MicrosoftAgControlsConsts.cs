/*
 * Fixed Guid identifiers that the recording providers in this namespace pass to CreateEvent to
 * name a recorded event, and to the SetData calls to key each value attached to it. Each control
 * section pairs an event id with one or more data ids.
 */
using System;
using System.Windows.Controls;

namespace MicrosoftAgControlsSupport
{
    internal class MicrosoftAgControlsConsts
    {
		////////////////////////////////////////////////////////////////
        // Calendar
		internal static readonly System.Guid TP_MicrosoftAgCalendarSelectDateEvent = new System.Guid("56485d87-dae1-4969-912c-e3b6efd22637");
		/// <summary>
		/// Both the calendar and date picker providers use this key for the chosen date, which they
		/// store as an OLE Automation date double.
		/// </summary>
		internal static readonly System.Guid TP_MicrosoftAgCalendarSelectedDate = new System.Guid("7f6540da-f5c1-4fc7-b67d-6d8701940e6d");

        ////////////////////////////////////////////////////////////////
        // TextBox
		internal static readonly System.Guid TP_MicrosoftAgTextBoxNewTextEvent = new System.Guid("bb45ec35-1f5a-450b-809f-0f75f995ef4d");
		internal static readonly System.Guid TP_MicrosoftAgTextBoxNewTextData = new System.Guid("eed23c44-446a-4283-87f2-78bc3c907522");

          ////////////////////////////////////////////////////////////////
        // AutoCompleteBox
		internal static readonly System.Guid TP_MicrosoftAgAutoCompleteBoxNewTextEvent = new System.Guid("1a840f36-79fe-476c-9173-ffe4312193ba");
		internal static readonly System.Guid TP_MicrosoftAgAutoCompleteBoxNewTextData = new System.Guid("71b1b1e7-a4bc-47b8-ba5c-e7d21342852c");

          ////////////////////////////////////////////////////////////////
        // PasswordBox
		internal static readonly System.Guid TP_MicrosoftAgPasswordBoxNewTextEvent = new System.Guid("dc0594d0-e13d-4c4c-9f5a-25aa736c1917");
		internal static readonly System.Guid TP_MicrosoftAgPasswordBoxNewTextData = new System.Guid("443b7b03-211f-4dca-a46c-a48e58117fbe");

        ///////////////////////////////////////////
		// ScrollBar
		internal static readonly System.Guid TP_MicrosoftAgScrollBarOrientationData = new System.Guid("f865b3b1-df03-486c-83de-86629390a417");

        ////////////////////////////////////////
        // Slider   
		internal static readonly System.Guid CM_ScrollBar_wPosition_Event = new System.Guid("9f42879c-d6e1-40c1-a923-33d60a55b720");
		internal static readonly System.Guid CM_ScrollBar_Position = new System.Guid("7e308038-33a3-418e-901b-f75457e1a485");
    }
}
