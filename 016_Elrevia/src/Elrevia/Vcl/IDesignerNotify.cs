/*
 * Contract for Modified and Notification callbacks that also acts as an IServiceProvider.
 * Notification passes the affected object together with a TOperation value.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("B971E807-E3A6-11D1-AAB1-00C04FB16FBC")]
    public interface IDesignerNotify : System.IServiceProvider
    {
        void Modified();
        
        void Notification(System.MarshalByRefObject AnObject, Elrevia.Vcl.TOperation Operation);
    }
}
