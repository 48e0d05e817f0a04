/*
 * Delegate that receives a reader and a component name, and lets the handler supply a Component
 * through the ref parameter.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    public delegate void TAncestorNotFoundEvent(TReader Reader, string ComponentName, [Elrevia.Delphi.TAliasTypeAttribute(typeof(Elrevia.Delphi.e))] Elrevia.Delphi.e ComponentClass, ref System.ComponentModel.Component Component);
}
