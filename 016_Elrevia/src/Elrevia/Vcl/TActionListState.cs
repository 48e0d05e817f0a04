/*
 * Byte enum with three states: normal, suspended, and suspended-enabled, numbered 0 to 2.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TActionListState : byte
    {
        asNormal = 0,  asSuspended = 1,  asSuspendedEnabled = 2,
    }
}
