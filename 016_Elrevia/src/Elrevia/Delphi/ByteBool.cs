/*
 * Enum over a signed byte that names 0 as MinValue and -1 as MaxValue, marked as a subrange.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    [TInt32Subrange(-2147483648, 2147483647, typeof(ByteBool))]
    [TSubrange()]
    public enum ByteBool : sbyte
    {
        MinValue = 0,
        MaxValue = -1,
    }
}
