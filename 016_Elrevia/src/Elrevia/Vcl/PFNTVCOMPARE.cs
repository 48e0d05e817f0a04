/*
 * Comparison callback over two int values and an int sort value that returns an int.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public delegate int PFNTVCOMPARE(int lParam1, int lParam2, int lParamSort);
}
