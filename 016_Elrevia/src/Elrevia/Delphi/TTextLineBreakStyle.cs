/*
 * Byte enum that chooses between LF-only and CR+LF line breaks.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public enum TTextLineBreakStyle : byte
    {
        tlbsLF = 0,  tlbsCRLF = 1,
    }
}
