/*
 * Holds Guid identifiers for the Infragistics recording providers: InfragisticsEventType values
 * are the event kinds passed to CreateEvent, and InfragisticsEventData values key extra data
 * attached with SetData. The editor buttons provider compares its event type against these fields
 * by value to decide which data to add.
 */
using System;

namespace FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport
{
  internal sealed class InfragisticsEventType
  {
    public static readonly Guid TP_InfragisticsUltraButton_ClickEvent =
      new Guid("CF011EB3-83B6-49f2-A1CA-38FC965A936B");
    public static readonly Guid TP_InfragisticsUltraDropDownButton_ClickEvent =
      new Guid("14F1BEE3-D239-4cca-A899-B6E59FE94742");
    public static readonly Guid TP_InfragisticsUltraDropDownButton_DropDownEvent =
      new Guid("20EF5B14-6562-4917-A0FD-473FF2F8B08D");
    public static readonly Guid TP_InfragisticsUltraDropDownButton_ClosedUpEvent =
      new Guid("58CF69CD-8FC2-4a70-AA7C-F9F9BD3E8805");
    public static readonly Guid TP_InfragisticsUltraTabControl_ActiveTabChangedEvent =
      new Guid("FBC2E9C5-4ED8-492f-8CEC-09F3FB34A6E0");
    public static readonly Guid TP_InfragisticsUltraTabControl_TabClosedEvent =
      new Guid("D3B2CABA-38FF-4dd0-B05F-FB357F75DB1A");
    public static readonly Guid TP_InfragisticsUltraTree_AfterExpandEvent = 
      new Guid("4EB9005B-1E66-4ea1-9040-4421ACB03542");
    public static readonly Guid TP_InfragisticsUltraEditorButtons_AfterCheckStateChangedEvent =
      new Guid("F0A0D188-C0ED-4b6c-9E9F-114D03359553");
    public static readonly Guid TP_InfragisticsUltraEditorButtons_AfterCloseUpEvent =
      new Guid("7C1C0C0D-7B47-4c6f-96C0-70F3D5B64C37");
    public static readonly Guid TP_InfragisticsUltraEditorButtons_BeforeDropDownEvent =
      new Guid("21235410-395D-4f2c-BE32-3DC225BA7365");
    public static readonly Guid TP_InfragisticsUltraEditorButtons_ClickEvent =
      new Guid("860AC079-0B12-4fe7-A532-F082D971FC3A");
    public static readonly Guid TP_InfragisticsUltraEditorButtons_SpinEvent =
      new Guid("B23F5B3E-BA85-43cf-A63D-294DF45F33F0");
    public static readonly Guid TP_InfragisticsUltraExplorerBar_GroupCollapsingEvent =
      new Guid("486AB8AC-EEC4-4b6e-91F9-777B19445207");
    public static readonly Guid TP_InfragisticsUltraExplorerBar_GroupExpandingEvent =
      new Guid("15F445C0-C6EA-43f7-991E-60156BBFFC6A");
    public static readonly Guid TP_InfragisticsUltraExplorerBar_SelectedGroupChangingEvent =
      new Guid("97FD883E-5CC2-49ee-8D19-1FE1F2A8B01C");
    /// <summary>
    /// The grid provider records both row expansion and collapse under this single type, telling
    /// them apart by a true or false value stored under TP_GridExpandState.
    /// </summary>
    public static readonly Guid TP_InfragisticsUltraGrid_AfterRowExpandedEvent =
      new Guid("F5C757B5-62DC-4c83-B950-A23CCD025211");
    public static readonly Guid TP_InfragisticsXamDataGrid_RecordExpandedEvent =
      new Guid("01000F7C-7353-4991-8F27-B95C924A9E56");
  }

  internal sealed class InfragisticsEventData
  {
      /// <summary>
      /// Keys a string made of an object's full type name, a colon and its GetHashCode result, e.g.
      /// "N.T:12345", used to identify an editor button or an explorer bar group.
      /// </summary>
      public static readonly Guid TP_ClrObjectHashString =
          new Guid("71FDA46D-78FE-4867-A493-70B5AE97CC22");
      /// <summary>
      /// Holds 0 or 1 derived from the spin button's type: 1 for previous item, previous page and
      /// first, 0 for everything else.
      /// </summary>
      public static readonly Guid TP_InfragisticsUltraEditorButtons_SpinDirection =
          new Guid("55093D73-E820-42b2-A0C1-CBD0B1116F4C");
      /// <summary>
      /// Holds the button's CheckState property unboxed as int, set only for check-state-changed
      /// events.
      /// </summary>
      public static readonly Guid TP_InfragisticsUltraEditorButtons_CheckState =
          new Guid("CABED1FF-F7E5-4390-9D7F-F3DB52202945");
      /// <summary>
      /// Set only for editor button clicks, and always to 1.
      /// </summary>
      public static readonly Guid TP_InfragisticsUltraEditorButtons_ClickCount =
          new Guid("8D5A3F5B-6DEA-48cd-AF48-E044EE43B7D6");
      public static readonly Guid TP_GridExpandState =
          new Guid("833A8E8C-27BE-4740-8D25-6FA4E699E14E");
  }
}
