/*
 * Contract for reading attributes by index: a count, a name for each index, and a value for each
 * index and item pair.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IDesignCollection
    {
        int GetAttrCount();
        
        string GetAttr(int Index);
        
        string GetItemAttr(int Index, int ItemIndex);
    }
}
