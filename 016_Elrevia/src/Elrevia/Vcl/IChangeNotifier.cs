/*
 * Contract with a single parameterless Changed callback, given an interface identity by the Guid
 * attribute.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("1FB62321-44A7-11D0-9E93-0020AF3D82DA")]
    public interface IChangeNotifier
    {
        
        void Changed();
    }
}
