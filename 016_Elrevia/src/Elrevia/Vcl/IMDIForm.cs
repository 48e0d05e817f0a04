/*
 * Read-only contract for a form's style and its child forms: the active child, how many there are,
 * and one child by int index. All three properties are hidden from property browsers.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IMDIForm
    {
        TFormStyle GetFormStyle();
        
        [System.ComponentModel.BrowsableAttribute(false)]
        TForm ActiveMDIChild
        {
            get;
        }
        
        [System.ComponentModel.BrowsableAttribute(false)]
        int MDIChildCount
        {
            get;
        }
    
    
        /// <summary>
        /// IndexerName makes other .NET languages see this indexer under the name MDIChildren
        /// instead of Item.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
    [System.Runtime.CompilerServices.IndexerNameAttribute("MDIChildren")]
        TForm this[int I]
        {
            get;
        }

    }
}
