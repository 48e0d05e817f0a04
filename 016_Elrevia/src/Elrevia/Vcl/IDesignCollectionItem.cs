/*
 * Contract with a single GetOwner method that returns a MarshalByRefObject.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IDesignCollectionItem
    {
        System.MarshalByRefObject GetOwner();
    }
}
