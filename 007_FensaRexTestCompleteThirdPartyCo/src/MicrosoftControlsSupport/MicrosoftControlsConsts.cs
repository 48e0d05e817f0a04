/*
 * Holds the identifiers that tag recorded events and their data items for these controls, plus the
 * numeric check-state codes.
 */
namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  using System;
  using System.Windows.Forms;
  using System.Reflection.Emit;
  using FensaRex.TestComplete.CustomControls;
  
  // constants
  internal class MicrosoftControlsConsts
  {
    internal static readonly Guid TP_MicrosoftCheckBoxCheckStateChangedEvent = new Guid("C25C63BE-BC60-47f8-B186-E7973D81CB4B");

    internal static readonly Guid TP_MicrosoftCheckBoxCheckState = new Guid("E8907F13-1182-4bac-90AE-AD6544F46B02");

    /// <summary>
    /// Recorded as int, so these values are what a recorded check state holds.
    /// </summary>
    internal enum TCCheckBoxCheckState
    {
      cbUnChecked = 0,
      cbChecked = 1,
      cbGrayed = 2
    }


    /// <summary>
    /// Used by both the numeric and the domain up-down providers.
    /// </summary>
    internal static readonly Guid TP_MicrosoftUpDownValueChangedEvent = new Guid("3D27AD76-76D5-4D65-A201-D46C9E973247");

    internal static readonly Guid TP_MicrosoftUpDownValue = new Guid("B01E1C89-18D0-44fe-A487-701E3D0617C6");

    internal static readonly Guid TP_MicrosoftWPFToolkitCalendarDateChanged = new Guid("1b53e2c4-c382-47b8-a438-b00d0f4b6ff1");

    /// <summary>
    /// Used as the data key by both the calendar and the date picker providers.
    /// </summary>
    internal static readonly Guid TP_MicrosoftWPFToolkitCalendarNewDate = new Guid("2ff1ccaf-cbcc-48da-8591-ac75608607dc");

    internal static readonly Guid TP_MicrosoftWPFToolkitDatePickerDateChanged = new Guid("0837e839-0ac3-476c-a45f-a8bb08d183e4");
  }
}
