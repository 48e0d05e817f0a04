/*
 * Contract for measuring a menu item on a canvas; width and height are adjusted in place by ref.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IMenuItem
    {
        void MeasureItem(TCanvas ACanvas, ref int Width, ref int Height);
    }
}
