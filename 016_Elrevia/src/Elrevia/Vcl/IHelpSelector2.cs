/*
 * Extends IHelpSelector with SelectContext, which chooses from a TStrings list of viewers and
 * returns an int.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("F65368F4-CA3B-482C-ABD2-3FC23F801D8B")]
    public interface IHelpSelector2 : Elrevia.Vcl.IHelpSelector
    {
        int SelectContext(Elrevia.Vcl.TStrings Viewers);
    }
}
