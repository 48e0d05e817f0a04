/*
 * Action event delegate; handlers report their outcome by setting Handled by ref.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public delegate void TActionEvent(TBasicAction Action, ref bool Handled);
}
