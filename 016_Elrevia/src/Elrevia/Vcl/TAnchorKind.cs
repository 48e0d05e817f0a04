/*
 * Byte enum of the four anchor sides, numbered 0 through 3.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TAnchorKind : byte
    {
        akLeft = 0,  akTop = 1,  akRight = 2,  akBottom = 3,
    }
}
