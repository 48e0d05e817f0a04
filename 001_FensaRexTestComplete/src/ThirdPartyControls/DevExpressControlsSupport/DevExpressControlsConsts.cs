/*
 * Holds the GUIDs the DevExpress recording providers use in one flat list, both as event types
 * passed to CreateEvent and as keys passed to SetData. Fields are static readonly Guids, parsed
 * when the class is first used. Braces are optional for Guid(string), so the unbraced ItemIndex
 * entry parses the same way as the braced ones.
 */
using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    public class DevExpressControlsConsts
    {
        public static readonly Guid TP_DevExpressCheckEdit_CheckStateChangedEvent = new Guid("{98798D03-8207-eb4f-2234-45894248BEF7}");
        /// <summary>
        /// CheckEditRecordingProvider stores the control's CheckState cast to int, so the value is
        /// the System.Windows.Forms.CheckState number: 0 for Unchecked, 1 for Checked, 2 for
        /// Indeterminate.
        /// </summary>
        public static readonly Guid TP_DevExpressCheckEdit_CheckState = new Guid("{30494752-e8e8-0a41-a098-076707579CDC}");

        public static readonly Guid TP_DevExpressTimeEdit_EditValueChangedEvent = new Guid("{45894752-a159-49dc-855b-0bb808070D33}");
        public static readonly Guid TP_DevExpressTimeEdit_Time = new Guid("{45894752-5389-6f01-bc16-b4a405070202}");

        public static readonly Guid TP_DevExpressSpinEdit_ValueChangedEvent = new Guid("{84844752-9476-47ff-901b-0d0506080422}");
        /// <summary>
        /// SpinEditRecordingProvider stores the control's Value property as read, boxed in whatever
        /// type that property returns.
        /// </summary>
        public static readonly Guid TP_DevExpressSpinEdit_Value = new Guid("{45894740-f99e-42e1-883f-2909070171BA}");
        public static readonly Guid TP_DevExpressBaseSpinEdit_SpinEvent;
        public static readonly Guid TP_DevExpressTrackBarControl_EditValueChangedEvent = new Guid("{45067570-94a2-46fb-8ffd-0709079ff6A0}");
        public static readonly Guid TP_DevExpressXtraTabControl_SelectedPageChanged = new Guid("{47890290-83ef-48c3-abdd-7ea2a92bc0c0}");
        public static readonly Guid TP_DevExpressXtraNavBarControl_OnExpanded = new Guid("{47890290-1234-1234-1234-7ea2a92bc0c0}");
        public static readonly Guid TP_DevExpressXtraNavBarControl_OnCollapsed = new Guid("{47890290-2345-2345-2345-7ea2a92bc0c0}");
        public static readonly Guid TP_DevExpressXtraNavBarControl_OnGroupExpanded = new Guid("{47890290-1369-1324-5143-7ea2a92bc0c0}");
        public static readonly Guid TP_DevExpressXtraNavBarControl_OnGroupCollapsed = new Guid("{47890290-1367-9843-2132-7ea2a92bc0c0}");
        /// <summary>
        /// Holds the position of the event's group in the control's Groups list;
        /// XtraNavBarControlRecordingProvider records nothing when that position is -1.
        /// </summary>
        public static readonly Guid TP_DevExpressXtraNavBarControl_GroupIndex = new Guid("{47890290-43ef-48c3-abdd-7ea2a92bc0c0}");

        public static readonly Guid TP_DevExpressScrollBar_ScrollEvent = new Guid("{47890290-CC67-487E-AC97-7C14E89E707D}");
        public static readonly Guid TP_DevExpressListBoxControl_ItemIndex = new Guid("45894752-1c83-4050-8291-e809070f06ef");
        public static readonly Guid TP_DevExpressCheckedListBoxControl_ItemState = new Guid("{98790201-c9d4-4700-be59-c3880746807e}");
        public static readonly Guid TP_DevExpressCheckedListBoxControl_ItemCheckEvent = new Guid("{01f11800-73df-417c-b17c-5dd10af31bd2}");

        public static readonly Guid TP_DevExpressPopupBaseEdit_PopupEvent = new Guid("{d2c77c0b-715a-401e-b1a0-4b36a6d3fcf8}");
        public static readonly Guid TP_DevExpressDateEdit_DateTimeChangedEvent = new Guid("{147e6b2d-3876-49d8-85cb-baafd25dbe36}");
        /// <summary>
        /// Holds the DateEdit control's DateTime property value, read after DateTimeChanged fires.
        /// </summary>
        public static readonly Guid TP_DevExpressDateEdit_Date = new Guid("{be37307c-c166-4c2c-8ab2-9ebbd315093d}");

        public static readonly Guid TP_DevExpressTreeListBeforeExpandNode = new Guid("{3452E1ED-707B-431a-A21D-0F247D7C6197}");
        public static readonly Guid TP_DevExpressTreeListBeforeCollapseNode = new Guid("{E9FE353F-861C-43de-B520-BBE14944550B}");
    }
}
