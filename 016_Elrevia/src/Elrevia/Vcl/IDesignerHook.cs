/*
 * Designer contract that extends IDesignerNotify and IServiceProvider. It adds a readable and
 * writable form and IsControl flag, a filter that decides whether a message sent to a control is a
 * design message, grid and menu painting, rename validation, unique-name generation and access to
 * the root component. The message is passed by ref, so the filter can change it before the caller
 * sees it again.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IDesignerHook : Elrevia.Vcl.IDesignerNotify, System.IServiceProvider
    {
        [System.ComponentModel.BrowsableAttribute(false)]
        TCustomForm Form
        {
            get;
            set;
        }
        
        [System.ComponentModel.BrowsableAttribute(false)]
        bool IsControl
        {
            get;
            set;
        }
        
        bool IsDesignMsg(TControl Sender, ref TMessage Message);
        
        void PaintGrid();
        
        void PaintMenu();
        
        /// <summary>
        /// Receives both the component's current name and its proposed new name.
        /// </summary>
        void ValidateRename(System.ComponentModel.Component AComponent, [System.Runtime.InteropServices.In] string CurName, [System.Runtime.InteropServices.In] string NewName);
        
        /// <summary>
        /// Builds a unique name string from the given base name.
        /// </summary>
        string UniqueName([System.Runtime.InteropServices.In] string BaseName);
        
        System.ComponentModel.Component GetRoot();
    }
}
