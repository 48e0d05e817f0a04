/*
 * Holds GUID identifiers passed to CreateEvent for recorded combo-box, drop-down and toolbar
 * events, plus the check-state codes stored by the checkbox provider.
 */
using System;
using System.Windows.Forms;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class SyncfusionControlsConsts {
        public static readonly Guid TP_SyncfusionComboDropDown_DropDownChanged = new Guid("{0B788B5F-29A5-46C2-A855-3D9B770D0C09}");       
        public static readonly Guid TP_SyncfusionComboDropDown_CloseUp = new Guid("{3E4C4780-B4D0-4a5a-9F41-9F3D96BDC1CA}");
        public static readonly Guid TP_SyncfusionComboBoxBase_CloseUp = new Guid("{4B064F10-6F25-46f1-990B-DDD85F672F57}");
        public static readonly Guid TP_SyncfusionComboBoxBase_DropDown = new Guid("{F8E3F1C3-8FEB-425f-80E8-34F7D4E53B14}");
        public static readonly Guid TP_SyncfusionComboBoxBase_SelectedIndexChanged = new Guid("{1E3C09D5-7ACF-4C12-9156-939A37535EFD}");
        public static readonly Guid TP_SyncfusionXPToolBarItemCheckStateChanged = new Guid("{687799B6-21FB-4A75-AE04-4D2175A6B84C}");
        /// <summary>
        /// These numbers are what a recorded checkbox event carries, so changing them changes the
        /// recorded data.
        /// </summary>
        internal enum TCCheckBoxCheckState {
            cbUnChecked = 0,
            cbChecked = 1,
            cbGrayed = 2
        }
    }
}
