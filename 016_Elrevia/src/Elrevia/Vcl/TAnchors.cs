/*
 * Flags enum in which each bit is 1 shifted left by the matching TAnchorKind ordinal, so akLeft
 * together with akBottom is 1 | 8 = 9. The element-type attribute ties this set to TAnchorKind.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.FlagsAttribute()]
    [System.Serializable()]
    [Elrevia.Delphi.TSetElementTypeAttribute(typeof(Elrevia.Vcl.TAnchorKind))]
    public enum TAnchors : byte
    {
        akLeft = 1,  akTop = 2,  akRight = 4,  akBottom = 8,
    }
}
