/*
 * Static rectangle and point helpers that each forward to a method on TRect, TPoint or TSmallPoint
 * and return its result. The static constructor first sets the shared all-zero EmptyRect. It then
 * forces the Elrevia.Delphi.Units.System class constructor to run and finally calls
 * InitializeUnit, so that unit is initialized before any helper here runs.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl.Units
{
    public sealed class Types
    {

        /// <summary>
        /// Public and writable, so any caller can replace the shared value; it starts with all four
        /// edges at 0.
        /// </summary>
        public static TRect EmptyRect;

        static Types()
        {
            // Each edge is set on an unassigned struct local, and the complete value is then
            // copied into EmptyRect.
            TRect d;
            d.Left = 0;
            d.Right = 0;
            d.Top = 0;
            d.Bottom = 0;
            EmptyRect = d;
            // RunClassConstructor runs the named type's static constructor if it has not run yet,
            // which fixes the initialization order between units.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            InitializeUnit();
        }

        public static bool EqualRect([System.Runtime.InteropServices.In] TRect R1, [System.Runtime.InteropServices.In] TRect R2)
        {
            // Uses TRect.Equals on the two rectangles.
            bool d = R1.Equals(R2);
            return d;
        }

        public static TRect Rect(int ALeft, int ATop, int ARight, int ABottom)
        {
            TRect d = TRect.Create(ALeft, ATop, ARight, ABottom);
            return d;
        }

        public static bool PtInRect([System.Runtime.InteropServices.In] TRect ARect, [System.Runtime.InteropServices.In] TPoint P)
        {
            bool d = ARect.Contains(P);
            return d;
        }

        /// <summary>
        /// GetIntersect fills ARect through out and supplies the bool result, so ARect is assigned
        /// even when the method returns false.
        /// </summary>
        public static bool IntersectRect(out TRect ARect, [System.Runtime.InteropServices.In] TRect R1, [System.Runtime.InteropServices.In] TRect R2)
        {
            bool d = R1.GetIntersect(R2, out ARect);
            return d;
        }

        public static bool IsRectEmpty([System.Runtime.InteropServices.In] TRect ARect)
        {
            bool d = ARect.IsEmpty();
            return d;
        }

        /// <summary>
        /// The rectangle is replaced by its moved copy through ref; the result is fixed at true
        /// whatever the input.
        /// </summary>
        public static bool OffsetRect(ref TRect ARect, int DX, int DY)
        {
            ARect = ARect.GetOffset(DX, DY);
            bool d = true;
            return d;
        }

        /// <summary>
        /// Unlike Rect, this takes a width and height instead of right and bottom edges.
        /// </summary>
        public static TRect Bounds(int ALeft, int ATop, int AWidth, int AHeight)
        {
            TRect d = TRect.Bounds(ALeft, ATop, AWidth, AHeight);
            return d;
        }

        public static TPoint CenterPoint([System.Runtime.InteropServices.In] TRect ARect)
        {
            TPoint d = ARect.GetCenterPoint();
            return d;
        }

        public static TPoint Point(int AX, int AY)
        {
            TPoint d = TPoint.Create(AX, AY);
            return d;
        }

        public static TSmallPoint SmallPoint(short AX, short AY)
        {
            TSmallPoint d = TSmallPoint.Create(AX, AY);
            return d;
        }

        /// <summary>
        /// The overloads for TPoint and TSmallPoint each defer to their own type's IsInvalid.
        /// </summary>
        public static bool InvalidPoint([System.Runtime.InteropServices.In] TPoint At)
        {
            bool d = At.IsInvalid();
            return d;
        }

        public static bool InvalidPoint([System.Runtime.InteropServices.In] TSmallPoint At)
        {
            bool d = At.IsInvalid();
            return d;
        }

        /// <summary>
        /// Called last by the static constructor; its body is empty.
        /// </summary>
        public static void InitializeUnit()
        {
        }

        private class TypeReferences
        {
            private int[] TIntegerDynArray;

            private TPoint TPoint;

            private TSmallPoint TSmallPoint;

            private TSize TSize;

            private TRect TRect;
        }
    }
}
