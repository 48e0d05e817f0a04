/*
 * Extends the extended and custom help viewer contracts with a getter and setter pair for one
 * boolean UseDefaultTopic flag.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("69418F09-5E49-4899-9E13-9FE3C1497566")]
    public interface IHelpSystemFlags : Elrevia.Vcl.IExtendedHelpViewer, Elrevia.Vcl.ICustomHelpViewer
    {
        bool GetUseDefaultTopic();
        
        void SetUseDefaultTopic(bool AValue);
    }
}
