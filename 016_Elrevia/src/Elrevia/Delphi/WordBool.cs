/*
 * Enum over a 16-bit signed integer that names 0 as MinValue and -1 as MaxValue, marked as a
 * subrange.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    [TSubrange()]
    [TInt32Subrange(-2147483648, 2147483647, typeof(WordBool))]
    public enum WordBool : short
    {
        MinValue = 0,
        MaxValue = -1,
    }
}
