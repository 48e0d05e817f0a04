/*
 * Delegate type with no parameters and no return value, supplied by callers.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public delegate void TVCLInitLocaleOverride();
}
