/*
 * Contract with two parameterless callbacks, OnDestroy and OnResize, that return nothing.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IOleForm
    {
        void OnDestroy();
        
        void OnResize();
    }
}
