/*
 * Contract that exposes a control's drag mode, popup menu, mouse-capture flag, font and window
 * procedure, and lets callers attach or detach delegates by event name. The three properties are
 * hidden from property browsers by Browsable(false).
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public interface IControl
    {
        [System.ComponentModel.BrowsableAttribute(false)]
        TDragMode DragMode
        {
            get;
            set;
        }
        
        /// <summary>
        /// Takes an event name and a multicast delegate; UnhookDelegate takes the same pair.
        /// </summary>
        void HookDelegate(string EventName, System.MulticastDelegate Handler);
        
        [System.ComponentModel.BrowsableAttribute(false)]
        TPopupMenu PopupMenu
        {
            get;
            set;
        }
        
        void UnhookDelegate(string EventName, System.MulticastDelegate Handler);
        
        /// <summary>
        /// The message is passed by ref, so an implementation can write results back into the
        /// caller's TMessage.
        /// </summary>
        void WndProc(ref TMessage Msg);
        
        void RestoreWndProc();
        
        TFont GetFont();
        
        [System.ComponentModel.BrowsableAttribute(false)]
        bool MouseCapture
        {
            get;
            set;
        }

    }
}
