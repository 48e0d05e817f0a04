/*
 * Delegate type with no parameters and no return value, so each instance is a plain action.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public delegate void _FinalizeHandler();
}
