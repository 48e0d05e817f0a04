/*
 * Byte enum of text alignments: left-justify, right-justify and center.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TAlignment : byte
    {
        taLeftJustify = 0,  taRightJustify = 1,  taCenter = 2,
    }
}
