/*
 * Contract with a single BeforeFree callback that takes no arguments and returns nothing.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public interface IFreeNotify
    {
        void BeforeFree();
        
    }
}
