/*
 * Byte enum of seven auto-complete option ordinals, 0 through 6: suggest, append, search, prefix
 * filtering, tab use, list drop on up/down keys, and right-to-left reading.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TAutoCompleteOption : byte
    {
        acoAutoSuggest = 0,  acoAutoAppend = 1,  acoSearch = 2,  acoFilterPrefixes = 3,  acoUseTab = 4,  acoUpDownKeyDropsList = 5,  acoRtlReading = 6,
    }
}
