/*
 * Contract for reading and writing a method-valued property on an instance, identified by a
 * MemberInfo, and for finding a unit name for a type. Each call returns a bool for success, and
 * values come back through out parameters, so callers must check the bool before using them.
 */
using System;
using System.Reflection;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using Elrevia.Delphi;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IProxyTypInfoSupport
    {
        bool GetMethodProp(object AInstance, System.Reflection.MemberInfo APropInfo, out Elrevia.Delphi.TMethod AMethod);
        
        bool SetMethodProp(object AInstance, System.Reflection.MemberInfo APropInfo, [System.Runtime.InteropServices.In] Elrevia.Delphi.TMethod AMethod);
        
        bool GetUnitName(System.Type ATypeInfo, out string AUnitName);
    }
}
