/*
 * Holds the GUIDs that name kinds of recorded user actions, one static readonly field each, parsed
 * from its string when the class is first used. An event's type and its argument keys come from
 * separate tables: a provider picks a type GUID when it creates the event, then stores values
 * under ControlEventData keys. The class has no instance state, and nothing here reads the values,
 * so their meaning lies wholly in how they are matched elsewhere.
 */
using System;

namespace FensaRex.TestComplete.ControlsSupport
{
    /// <summary>
    /// Defines the event type GUIDs.
    /// </summary>
    /// <remarks>
    /// Used by the recording providers when they create events
    /// with the CreateEvent method; the event arguments are
    /// identified by ControlEventData members.
    /// </remarks>
    internal sealed class ControlEventType
    {
        /// <summary>
        /// Guid(string) ignores the case of the hex digits, so the lower-case string for
        /// CM_GridView_DblClickColumnHeader_Event parses just like the upper-case ones. Only the
        /// digits decide equality.
        /// </summary>
        public static readonly Guid CM_Button_ClickButton_Event = new Guid("0753DFB3-F528-4E0C-81D4-74793EA68814");
        public static readonly Guid CM_RadioButton_ClickButton_Event = new Guid("F535C57C-4858-4059-97C3-B5E6C1205F29");
        public static readonly Guid CM_CheckBox_ClickButton_Event = new Guid("C5C39EA9-23C8-46E4-886B-C3B4F6D7DE94");
        public static readonly Guid CM_ToggleButton_ClickButton_Event = new Guid("D7EE2B49-5D50-41B4-BBB9-99D30DC712B2");
        public static readonly Guid CM_DropDownButton_ClickButton_Event = new Guid("B8078207-7CBF-41D0-85A3-3E8CAD6F88ED");
        public static readonly Guid CM_DropDownButton_DropDown_Event = new Guid("7375DEDE-3CD0-4DF3-8E8E-A2292FD33E27");
        public static readonly Guid CM_SimpleHyperLink_ClickLink_Event = new Guid("66ED8FD3-4444-410C-AD08-CF0F5A933285");
        /// <summary>
        /// The DevExpress scroll-bar provider records its own type,
        /// DevExpressControlsConsts.TP_DevExpressScrollBar_ScrollEvent, rather than this one, yet
        /// fills it under ControlEventData.CM_ScrollBar_Position. Type and argument keys need not
        /// come from the same table.
        /// </summary>
        public static readonly Guid CM_ScrollBar_wPosition_Event = new Guid("66ED8FD3-34d3-410C-AD08-2AFAF6F91587");
        public static readonly Guid CM_TrackBar_wPosition_Event = new Guid("66ED8FD3-99C8-486A-8354-7AE4FC3B08F4");
        /// <summary>
        /// Likewise, the DevExpress popup-edit provider uses TP_DevExpressPopupBaseEdit_PopupEvent
        /// for both opening and closing. It tells the two apart by the boolean stored under
        /// CM_DropDown_Dropped, not by a separate event type.
        /// </summary>
        public static readonly Guid CM_DropDown_DropDown_Event = new Guid("2BF4D1F2-A80C-4DC2-8D64-163A48A64006");
        public static readonly Guid CM_ComboBox_ClickItem_Event = new Guid("CBF389D3-7D99-4c44-8321-C12E0B2BA7DC");
        public static readonly Guid CM_RadioGroup_ClickItem_Event = new Guid("E09EB96E-71FB-493f-9A2B-2875B6ECC2A0");
        public static readonly Guid CM_CheckedListBox_CheckItem_Event = new Guid("E09EB96E-34C1-410c-9BBE-3DC73FD49D6C");
        public static readonly Guid CM_ListBox_ClickItem_Event = new Guid("E09EB96E-4FDB-499d-9294-37A97FE2C99E");
        public static readonly Guid CM_ListBox_DblClickItem_Event = new Guid("FCF2C100-097F-410e-8B7A-8B91BBD54095");
        public static readonly Guid CM_TabControl_ClickTab_Event = new Guid("B06242D9-9738-4261-A354-53D8F022EF0E");
        public static readonly Guid CM_ClosableTabControl_CloseTab_Event = new Guid("8162A6CF-0D27-4CAC-9EE0-C7E2624C9D52");
        public static readonly Guid CM_TreeView_ClickItem_Event = new Guid("8FA9115A-D149-4998-B55B-D3D07F0D52DE");
        public static readonly Guid CM_TreeView_DblClickItem_Event = new Guid("9C4DD574-1329-4bab-AD5F-3F05C68D58DE");
        public static readonly Guid CM_TreeView_ExpandItem_Event = new Guid("6E6EFA5D-91B7-4f65-B26A-A0D11CB96F55");
        /// <summary>
        /// Click and double-click on the same part of a control are separate fields, so the kind of
        /// click is carried by which type GUID is chosen.
        /// </summary>
        public static readonly Guid CM_GridView_ClickCell_Event = new Guid("B1BA55EB-B420-450C-8DD5-0F38C28B9DB8");
        public static readonly Guid CM_GridView_DblClickCell_Event = new Guid("3D47D231-5963-44a5-B8E7-F5075CCBEC6B");
        public static readonly Guid CM_GridView_ClickRowIndicator_Event = new Guid("C63A042D-1BB9-4EDA-AE00-A37425B0E84A");
        public static readonly Guid CM_GridView_DblClickRowIndicator_Event = new Guid("170EB49F-5258-49c9-8083-78F4D180B2FD");
        public static readonly Guid CM_GridView_ClickColumnHeader_Event = new Guid("DF12CAE6-CB73-4102-B077-253ED656B996");
        public static readonly Guid CM_GridView_DblClickColumnHeader_Event = new Guid("66b94f5e-af7c-4729-9258-2f09fa298ef5");
        public static readonly Guid CM_GridView_ClickNewRowCell_Event = new Guid("1D85E60F-97E8-4CCD-9E70-E35742B68627");
        public static readonly Guid CM_GridView_DblClickNewRowCell_Event = new Guid("EBC7AA9D-A78D-48da-A100-7A7F89875CB6");
        public static readonly Guid CM_GridView_ClickNewRowIndicator_Event = new Guid("AC90EB9C-2AB0-4456-9586-11AC62CA8466");
        public static readonly Guid CM_GridView_DblClickNewRowIndicator_Event = new Guid("98CA55F6-2189-4477-B145-A47BE5385333");
        public static readonly Guid CM_Bar_ClickItem_Event = new Guid("2F2CE0CF-3F37-409C-A30B-92C691CAD412");
        public static readonly Guid CM_Bar_DblClickItem_Event = new Guid("5B44B8E0-63FD-45f4-A87E-7543BA2A97FC");
        public static readonly Guid CM_Bar_CheckItem_Event = new Guid("0525217A-461E-402d-A9FB-0E75ADC72999");
        public static readonly Guid CM_ExplorerBar_ClickItem_Event = new Guid("19934A75-F3C6-4C1F-8144-F7C75C1D77E2");
        public static readonly Guid CM_ExplorerBar_ExpandGroup_Event = new Guid("304D0CD9-77F9-4715-9402-55EE35C5C645");
        public static readonly Guid CM_StatusBar_ClickItem_Event = new Guid("FA996716-5161-4fc3-8831-0620824659A7");
        public static readonly Guid CM_StatusBar_DblClickItem_Event = new Guid("84AFF719-07F6-4eac-8906-E54A69250951");
        public static readonly Guid CM_PropertyGridView_ClickLabel_Event = new Guid("C17E6DB3-D417-4501-B4EF-028FB67110F2");
        public static readonly Guid CM_PropertyGridView_DblClickLabel_Event = new Guid("30CD8F45-A670-45f4-9897-ED0707DF0FCB");
        public static readonly Guid CM_PropertyGridView_ClickValue_Event = new Guid("9B786725-E2ED-44cf-8F1B-9F95AA1B4A94");
        public static readonly Guid CM_PropertyGridView_DblClickValue_Event = new Guid("E8EA1A93-2581-451a-9DCB-FC2B473E73B6");
        public static readonly Guid CM_PropertyGridView_Expand_Event = new Guid("22F69609-EE21-4ff3-8E1B-1884A14BFABF");
        /// <summary>
        /// As with every entry, a string the Guid constructor cannot parse throws during static
        /// initialization and leaves every field of the class unreachable. A new entry also needs a
        /// value not already used, since types are matched only by value.
        /// </summary>
        public static readonly Guid CM_TextEdit_SetText_Event = new Guid("2272BF93-5C13-4fa2-8E92-4E6958F7E3F8");
    }
}
