/*
 * Defines two sealed holders of static Guid identifiers, one set named for control actions and one
 * named for data items attached to those actions. In the rest of this document, ControlEventData
 * keys are passed to SetData on recorded events: CM_GridView_RowName and CM_TabControl_TabName,
 * each paired with a value the Infragistics providers compute. The event kinds there come from the
 * parallel Infragistics tables. Neither class holds state beyond these values, which are built
 * once when each type is first initialized.
 */
using System;

namespace FensaRex.TestComplete.ControlsSupport
{  
  /// <summary>
  /// Each field is static readonly rather than const because C# has no Guid constants; the string
  /// is parsed once at type initialization, and later comparisons with == compare the 128-bit
  /// value, not the reference.
  /// </summary>
  internal sealed class ControlEventType
  {
    /// <summary>
    /// The literal strings mix upper- and lower-case hex; Guid parsing ignores case, so only the
    /// digits decide the value, and editing any digit gives the same field name a different
    /// identifier.
    /// </summary>
    public static readonly Guid CM_Button_ClickButton_Event = 
      new Guid("A8D8C0FC-EE00-4deb-814E-4E4C64F10F47");
    public static readonly Guid CM_RadioButton_ClickButton_Event = 
      new Guid("06E7221A-1961-4ef7-8F3D-AD29603BF60E");
    public static readonly Guid CM_CheckBox_ClickButton_Event = 
      new Guid("4888FA5C-52BC-45cb-8FB0-4DE4FF4BC622");
    public static readonly Guid CM_ToggleButton_ClickButton_Event = 
      new Guid("cdb15aaf-13ba-4dcd-854c-860dbb163ba4");
    public static readonly Guid CM_DropDownButton_ClickButton_Event = 
      new Guid("1a8017ca-8204-4de8-88cc-53589079a33b");
    public static readonly Guid CM_DropDownButton_DropDown_Event = 
      new Guid("b83d6344-52c5-46ff-ae36-4f88b9bbc915");
    public static readonly Guid CM_SimpleHyperLink_ClickLink_Event = 
      new Guid("2BE1A001-F71C-4eab-B4CE-07AD7A9341A1");
    public static readonly Guid CM_ScrollBar_wPosition_Event = 
      new Guid("c75f3aea-b67a-4354-8c93-25c8b39b2796");
    public static readonly Guid CM_TrackBar_wPosition_Event = 
      new Guid("1dabe711-8aef-4d22-9b4f-c8d06b681baf");
    public static readonly Guid CM_DropDown_DropDown_Event = 
      new Guid("6adac27c-e206-4e21-82c1-9eb0e2485161");
    public static readonly Guid CM_ComboBox_ClickItem_Event = 
      new Guid("af2041d3-d306-49f4-8dd0-0f1035e6d26e");
    public static readonly Guid CM_RadioGroup_ClickItem_Event = 
      new Guid("6DD18286-D88D-4cde-A67F-E5B38A51DC94");
    public static readonly Guid CM_CheckedListBox_CheckItem_Event = 
      new Guid("97b43233-68f3-4011-8c97-24fa1499d60d");
    public static readonly Guid CM_ListBox_ClickItem_Event = 
      new Guid("6218db2b-4c84-4d7c-8b5d-3821af4d13c6");
    public static readonly Guid CM_ListBox_DblClickItem_Event = 
      new Guid("F181BAB2-AC10-49db-B5ED-CFEA7221B62F");
    public static readonly Guid CM_TabControl_ClickTab_Event = 
      new Guid("24c792a9-072f-40e6-aba6-002df2d8a178");
    public static readonly Guid CM_ClosableTabControl_CloseTab_Event = 
      new Guid("a52b377b-720f-4199-89cc-7632e8ef7b33");
    public static readonly Guid CM_TreeView_ClickItem_Event = 
      new Guid("66f45b3c-c5cf-4839-8cce-b3b1a234960b");
    public static readonly Guid CM_TreeView_DblClickItem_Event = 
      new Guid("c5dbcd52-58fa-4c6b-a1ff-e8f42ae16bd7");
    public static readonly Guid CM_TreeView_ExpandItem_Event = 
      new Guid("4cc1a49e-ad79-42af-8fc6-101eaaef0e53");
    /// <summary>
    /// The GridView entries come in click and double-click pairs for cells, row indicators, column
    /// headers and new-row cells; each member of a pair is its own Guid, so the two actions compare
    /// unequal.
    /// </summary>
    public static readonly Guid CM_GridView_ClickCell_Event =
      new Guid("82ad0fcc-296c-405a-96b5-f43220e28fe6");
    public static readonly Guid CM_GridView_DblClickCell_Event =
      new Guid("464b2e34-7b77-499f-9df7-4135af34271b");
    public static readonly Guid CM_GridView_ClickRowIndicator_Event =
      new Guid("1d7352d0-9cbe-4a1d-af20-5f9fac34a66c");
    public static readonly Guid CM_GridView_DblClickRowIndicator_Event =
      new Guid("61e716b0-cb84-413f-9064-c99452ddd2c1");
    public static readonly Guid CM_GridView_ClickColumnHeader_Event =
      new Guid("aada9e4a-1248-4783-8f74-1cc893e17b11");
    public static readonly Guid CM_GridView_DblClickColumnHeader_Event =
      new Guid("e5af161f-3819-4e89-9ef9-682b63c33d3e");
    public static readonly Guid CM_GridView_ClickNewRowCell_Event = 
      new Guid("e6621b0d-bc09-4a3e-a6da-5b655f80ff7b");
    public static readonly Guid CM_GridView_DblClickNewRowCell_Event = 
      new Guid("aa4d1fdd-5328-47ed-8b12-c843222fafe0");
    public static readonly Guid CM_GridView_ClickNewRowIndicator_Event =
      new Guid("fe4b7d92-ffcf-48c8-a34a-18623815f06b");
    public static readonly Guid CM_GridView_DblClickNewRowIndicator_Event = 
      new Guid("f02954ce-2db9-4ac8-9439-c0211c6e53b5");
    public static readonly Guid CM_Bar_ClickItem_Event = 
      new Guid("99b12f28-92b8-47f3-82e6-fb551b04d832");
    public static readonly Guid CM_Bar_DblClickItem_Event = 
      new Guid("5422cdfa-1536-443b-bef8-35f654a285dc");
    public static readonly Guid CM_Bar_CheckItem_Event = 
      new Guid("6dd03ff3-7740-4cd6-988c-81411f690df2");
    public static readonly Guid CM_ExplorerBar_ClickItem_Event = 
      new Guid("f0043dde-00a1-4509-9b65-391cd96490fb");
    public static readonly Guid CM_ExplorerBar_ExpandGroup_Event = 
      new Guid("6b2adaf4-9340-4c48-9542-7a2046202a6f");
    public static readonly Guid CM_StatusBar_ClickItem_Event = 
      new Guid("323e7ace-e66a-4b87-9dff-41b9f184d176");
    public static readonly Guid CM_StatusBar_DblClickItem_Event = 
      new Guid("31e14607-09ac-4fd7-bd0e-056554e11925");
    /// <summary>
    /// PropertyGridView has separate identifiers for label and value clicks, each with a
    /// double-click twin, plus one for expanding an entry.
    /// </summary>
    public static readonly Guid CM_PropertyGridView_ClickLabel_Event =
      new Guid("90410680-41e1-468c-9f23-80306e111677");
    public static readonly Guid CM_PropertyGridView_DblClickLabel_Event =    
      new Guid("6acc9aa1-a4bc-4f9e-9adf-b803f120eaa4"); 
    public static readonly Guid CM_PropertyGridView_ClickValue_Event =
      new Guid("0abf21dd-2788-486c-8ede-16fffd62a9d0");
    public static readonly Guid CM_PropertyGridView_DblClickValue_Event =    
      new Guid("1cd09b5a-230f-4baf-964b-7bda8a45bbed"); 
    public static readonly Guid CM_PropertyGridView_Expand_Event =
      new Guid("e7847919-a319-4ccb-af7c-44bd4fbac22f");
    /// <summary>
    /// A new event kind needs a freshly generated Guid; copying an existing string would make two
    /// fields compare equal and be indistinguishable wherever they are matched.
    /// </summary>
    public static readonly Guid CM_TextEdit_SetText_Event = 
      new Guid("DB68824C-52D6-4c33-9126-A5DF65EE48A2");
  }
  
  /// <summary>
  /// ControlEventData holds keys for values attached to an event rather than event kinds, and one
  /// key may carry values of different runtime types depending on which provider sets it.
  /// </summary>
  internal sealed class ControlEventData
  {
    public static readonly Guid CM_CheckBox_Checked =
      new Guid("71954d72-6fd3-449a-a6c2-a1305cd5e574");
    public static readonly Guid CM_ToggleButton_Checked =
      new Guid("c12bec81-4dd4-4c07-8147-e38b690cccb9");
    public static readonly Guid CM_DropDownButton_Dropped =
      new Guid("41322a86-9e5f-49ae-8b8c-02c3e918ac85");
    public static readonly Guid CM_ScrollBar_Position = 
      new Guid("eab9fdcf-8fad-4b58-a276-98adf56e0a35");
    public static readonly Guid CM_TrackBar_Position =
      new Guid("26b99013-e07b-4d0f-b3a8-e3cdd70e9189");
    public static readonly Guid CM_DropDown_Dropped =
      new Guid("b159f0bf-2c91-409e-8d66-896c1b7ac454");
    /// <summary>
    /// Several controls (ListBox, TreeView, GridView, Bar, StatusBar, PropertyGridView) get an
    /// ItemName key alongside separate ItemX and ItemY keys, so each of the three values can be set
    /// or left out independently on an event.
    /// </summary>
    public static readonly Guid CM_ComboBox_ItemName =
      new Guid("9ab1f545-ce5d-42e3-8821-75b1fd567a87");
    public static readonly Guid CM_RadioGroup_ItemName =
      new Guid("5F2E0C7D-ED4C-4c91-80FE-8E9F5025C044");
    public static readonly Guid CM_CheckedListBox_ItemName =
      new Guid("421eabc1-05c8-4f99-b116-7d18e3b48c34");
    public static readonly Guid CM_CheckedListBox_ItemChecked =
      new Guid("9016F761-7380-46a9-91F3-0525D421F02D");
    public static readonly Guid CM_ListBox_ItemName =
      new Guid("1f76321c-b98e-46fc-bca8-c06e03134bf1");
    public static readonly Guid CM_ListBox_ItemX =
      new Guid("eda9b514-8150-420d-8a5e-49aa3c6ad216");
    public static readonly Guid CM_ListBox_ItemY =
      new Guid("8885315a-4df9-423f-a8eb-5ed64ace8a07");
    /// <summary>
    /// The tab provider stores either a caption string or an integer index here: tabs captioned
    /// "Home" and "home" clash when compared ignoring case, so each is recorded by its list index,
    /// 0 or 1, instead of its text.
    /// </summary>
    public static readonly Guid CM_TabControl_TabName =
      new Guid("8351e61b-f6c5-4f0c-91df-7a7a8c3b14fe");
    public static readonly Guid CM_TreeView_ItemName =
      new Guid("d6b0eec1-cf4c-4d89-94b7-9e216225e7c1");
    public static readonly Guid CM_TreeView_ItemX =
      new Guid("324c297e-ffb4-4a41-89a6-964a0f027186");
    public static readonly Guid CM_TreeView_ItemY =
      new Guid("0727cdaa-216e-4cf6-a6b1-9355aa635038");   
    public static readonly Guid CM_TreeView_ItemExpanded =
      new Guid("9C83B860-8DE4-4470-B2DF-54DD0112F2E3");
    /// <summary>
    /// The Infragistics grid provider stores a row's Index property under CM_GridView_RowName, for
    /// example 2 for the third row, not a caption.
    /// </summary>
    public static readonly Guid CM_GridView_RowName =
      new Guid("ae07d468-5d61-48a6-bb0d-2985415ea022");
    public static readonly Guid CM_GridView_ColumnName =
      new Guid("89cbe025-9df9-4b49-a240-90011e861e17");
    public static readonly Guid CM_GridView_ItemX = 
      new Guid("3e55ebf1-4f5b-4f45-803e-ebfe5ed5e444");
    public static readonly Guid CM_GridView_ItemY = 
      new Guid("c8fdf5b5-6859-4663-84b7-b4c80f2cb2c9");
    public static readonly Guid CM_GridView_ChildViews =
      new Guid("149148EA-F19A-409b-B33D-5687C8F0CAFC");
    public static readonly Guid CM_Bar_ItemName =
      new Guid("36fd8dfe-dc17-45a0-932a-9d2b61da82af");
    public static readonly Guid CM_Bar_ItemX =
      new Guid("71e896e0-ba2b-4720-8c70-1b18e9cb7b4a");
    public static readonly Guid CM_Bar_ItemY =
      new Guid("c9b4451d-ac0b-40e4-a6c4-8c665bd81f35");
    public static readonly Guid CM_Bar_ItemChecked =
      new Guid("19ffd511-0f79-4ea2-ae66-27478ac4e468");
    public static readonly Guid CM_ExplorerBar_ItemName =
      new Guid("ae107938-dbb9-4b16-8fa7-34863004ef39");
    public static readonly Guid CM_ExplorerBar_GroupName =
      new Guid("d125cbea-6ab2-4904-96e7-3b77ed11f310");
    public static readonly Guid CM_ExplorerBar_GroupExpanded =
      new Guid("E13E499F-6CD9-4c29-BBB9-ECC0B82A956F");
    public static readonly Guid CM_StatusBar_ItemName =
      new Guid("9d8f65f4-8eef-4904-9203-0bb83b5d09a0");
    public static readonly Guid CM_StatusBar_ItemX =      
      new Guid("dec7ff23-7caf-4979-8e54-770868cf5bba");
    public static readonly Guid CM_StatusBar_ItemY =
      new Guid("1142183a-b334-4fe6-a2f7-a4a93e0a5878");
    public static readonly Guid CM_PropertyGridView_Entries =
      new Guid("903BD7AF-27E3-4e32-B4E0-ADC0D3056958");
    public static readonly Guid CM_PropertyGridView_ItemX =
      new Guid("D50EDFAD-153E-4630-849F-D282A87A439C");
    public static readonly Guid CM_PropertyGridView_ItemY =
      new Guid("666090C2-504B-4351-AEE0-4024FAD528C8");
    public static readonly Guid CM_PropertyGridView_EntryExpanded =
      new Guid("E9CC19AD-C6D4-4ecb-9B99-DE7B8DDD3281");
    public static readonly Guid CM_TextEdit_Text = 
      new Guid("000304D9-A32D-41f6-9B6A-89A079216535");
  }
}
