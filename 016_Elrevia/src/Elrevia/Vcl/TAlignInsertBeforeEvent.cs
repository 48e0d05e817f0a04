/*
 * Delegate that compares two controls within a parent control and answers with a bool.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public delegate bool TAlignInsertBeforeEvent(TWinControl Sender, TControl C1, TControl C2);
}
