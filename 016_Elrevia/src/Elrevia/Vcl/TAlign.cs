/*
 * Byte enum of seven alignments: none, the four edges, client and custom, numbered 0 to 6.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TAlign : byte
    {
        alNone = 0,  alTop = 1,  alBottom = 2,  alLeft = 3,  alRight = 4,  alClient = 5,  alCustom = 6,
    }
}
