using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Contains list of standard control events.
    /// </summary>
    internal sealed class ControlEventType
    {
        // (9bf6c95c-43a0-43c0-815e-c0a142c1a08e): Checked state of radcheckbox changed
        static public readonly Guid TP_RadCheckBoxStateChanged_Event = new Guid(0x9bf6c95c, 0x43a0, 0x43c0, 0x81, 0x5e, 0xc0, 0xa1, 0x42, 0xc1, 0xa0, 0x8e);
        // (5be36c71-dcf7-4f3e-9880-96bf5e917849): Checked state of RadToggleButton changed
        static public readonly Guid TP_TelerikRadToggleButtonStateChangedEvent = new Guid(0x5be36c71, 0xdcf7, 0x4f3e, 0x98, 0x80, 0x96, 0xbf, 0x5e, 0x91, 0x78, 0x49);
        // (5dd74888-e82d-4192-8ebb-4acb08605181): Text of RadTextBox changed
        static public readonly Guid TP_TelerikRadTextBoxTextChangingEvent = new Guid(0x5dd74888, 0xe82d, 0x4192, 0x8e, 0xbb, 0x4a, 0xcb, 0x08, 0x60, 0x51, 0x81);
        // (85f970a4-a26f-404b-a862-7e0e86e639c6): MaskedEditBox value changed
        static public readonly Guid TP_TelerikRadMaskedEditBoxValueChangedEvent = new Guid(0x85f970a4, 0xa26f, 0x404b, 0xa8, 0x62, 0x7e, 0x0e, 0x86, 0xe6, 0x39, 0xc6);
        // (5a2c9d08-ed38-47ce-829e-531b5dedf8cc): Value of RadSpinEditor changed
        static public readonly Guid TP_TelerikRadSpinEditorValueChangedEvent = new Guid(0x5a2c9d08, 0xed38, 0x47ce, 0x82, 0x9e, 0x53, 0x1b, 0x5d, 0xed, 0xf8, 0xcc);
        // (7a09cc2c-4fbf-41e3-9885-19b4265f9b77): TelerikRadSpinEditorValue
        static public readonly Guid TP_TelerikRadSpinEditorNewValue = new Guid(0x7a09cc2c, 0x4fbf, 0x41e3, 0x98, 0x85, 0x19, 0xb4, 0x26, 0x5f, 0x9b, 0x77);
        // (5e2d81ba-722d-4c3d-8740-819eb7a52a15): Drop down RadComboBox
        static public readonly Guid TP_TelerikRadComboBoxDropDownEvent = new Guid(0x5e2d81ba, 0x722d, 0x4c3d, 0x87, 0x40, 0x81, 0x9e, 0xb7, 0xa5, 0x2a, 0x15);
        // (730ef2c5-4de9-43d6-83ca-c9dc2cfff3d0): Close up RadComboBox
        static public readonly Guid TP_TelerikRadComboBoxCloseUpEvent = new Guid(0x730ef2c5, 0x4de9, 0x43d6, 0x83, 0xca, 0xc9, 0xdc, 0x2c, 0xff, 0xf3, 0xd0);
        // (6f7d10d5-73fd-436b-83c8-67b9592b04bf): Drop down RadMultiColumnComboBox
        static public readonly Guid TP_TelerikRadMultiColumnComboBoxDropDownEvent = new Guid(0x6f7d10d5, 0x73fd, 0x436b, 0x83, 0xc8, 0x67, 0xb9, 0x59, 0x2b, 0x04, 0xbf);
        // (ff4f7f38-c7f8-40c2-8dba-f2283ef38d0d): Close up RadMultiColumnComboBox
        static public readonly Guid TP_TelerikRadMultiColumnComboBoxCloseUpEvent = new Guid(0xff4f7f38, 0xc7f8, 0x40c2, 0x8d, 0xba, 0xf2, 0x28, 0x3e, 0xf3, 0x8d, 0x0d);
        // (d3c743ca-e8c0-40d2-80d5-8908b762b956): Value of RadScrollBar changed
        static public readonly Guid TP_TelerikRadScrollBarValue = new Guid(0xd3c743ca, 0xe8c0, 0x40d2, 0x80, 0xd5, 0x89, 0x08, 0xb7, 0x62, 0xb9, 0x56);
        // (0ecb54ee-f605-4ba4-8e2f-f4fe75971ec4): RadScrollBar value changed by user
        static public readonly Guid TP_TelerikRadScrollBarValueChangedEvent = new Guid(0x0ecb54ee, 0xf605, 0x4ba4, 0x8e, 0x2f, 0xf4, 0xfe, 0x75, 0x97, 0x1e, 0xc4);
        // (3157735a-cf8e-4e92-899b-7f96ea2c322b): RadTrack bar value changed by user
        static public readonly Guid TP_TelerikRadTrackBarValueChangedEvent = new Guid(0x3157735a, 0xcf8e, 0x4e92, 0x89, 0x9b, 0x7f, 0x96, 0xea, 0x2c, 0x32, 0x2b);
        // (b50019c8-16db-11de-8c30-0800200c9a66): The value of RadGridView cell changed
        static public readonly Guid TP_TelerikRadGridViewClickCellChangedEvent = new Guid(0xb50019c8, 0x16db, 0x11de, 0x8c, 0x30, 0x08, 0x00, 0x20, 0x0c, 0x9a, 0x66);
        // (ee39070c-6b43-46a4-97b9-d021e75e49a3): Change date by the user in RadCalendar 
        static public readonly Guid TP_TelerikRadCalendarDateChangedEvent = new Guid(0xee39070c, 0x6b43, 0x46a4, 0x97, 0xb9, 0xd0, 0x21, 0xe7, 0x5e, 0x49, 0xa3);
        // (c577ff04-0ca0-4b79-8786-a047a1dfbc53): Change date by the user in RadTimePicker
        static public readonly Guid TP_TelerikRadDateTimePickerValueChangedEvent = new Guid(0xc577ff04, 0x0ca0, 0x4b79, 0x87, 0x86, 0xa0, 0x47, 0xa1, 0xdf, 0xbc, 0x53);
        // Selected date of a calendar or date picker
        static public readonly Guid TP_CalendarSelectedDate = new Guid(0x6c1e0d52, 0x9b3a, 0x4f17, 0x8d, 0x2e, 0x5a, 0x41, 0xc7, 0x93, 0x0b, 0x6e);
    }
}
