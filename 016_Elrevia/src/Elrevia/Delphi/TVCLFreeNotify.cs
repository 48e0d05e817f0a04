/*
 * Delegate type that receives one object instance and returns nothing.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public delegate void TVCLFreeNotify(object AInstance);
}
