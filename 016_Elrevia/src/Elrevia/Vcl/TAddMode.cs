/*
 * Byte enum of three add modes: add first, add, and insert.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public enum TAddMode : byte
    {
        taAddFirst = 0,  
        taAdd = 1,
        taInsert = 2,
    }
}
