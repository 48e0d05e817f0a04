/*
 * Delegate that maps a System.Type and a suggested name to a string.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public delegate string TVCLGetClassName(System.Type AType, string ASuggestedName);
}
