/*
 * Contract for stepping through tab order, editing window creation parameters by ref, and reacting
 * when focus moves to a new control.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IWinControl
    {
        void SelectNext(TWinControl CurControl, bool GoForward, bool CheckTabStop);
        
        void CreateParams(ref TCreateParams Params);
        
        void FocusChanged(TWinControl NewFocusControl);
    }
}
