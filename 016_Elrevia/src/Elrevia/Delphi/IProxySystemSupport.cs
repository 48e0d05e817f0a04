/*
 * Contract for looking up a member by name on a class: the bool result reports whether the lookup
 * succeeded, and the member comes back through ACode.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public interface IProxySystemSupport
    {
        bool GetMethodAddress([TAliasType(typeof(e))] e AClass, [System.Runtime.InteropServices.In] string AName, out System.Reflection.MemberInfo ACode);
    }
}
