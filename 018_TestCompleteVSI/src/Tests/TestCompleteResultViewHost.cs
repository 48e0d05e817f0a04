using System;
using System.Runtime.InteropServices;
using System.ComponentModel.Design;
using Microsoft.Win32;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.OLE.Interop;

namespace TestComplete.VSI.Tests
{
    /// <summary>
    /// This class implements the tool window exposed by this package and hosts a user control.
    ///
    /// In Visual Studio tool windows are composed of a frame (implemented by the shell) and a pane, 
    /// usually implemented by the package implementer.
    ///
    /// This class derives from the ToolWindowPane class provided from the MPF in order to use its 
    /// implementation of the IVsWindowPane interface.
    /// </summary>
    [Guid(TestCompleteConsts.TestCompleteResultToolWindowID)]
    public class TestCompleteResultViewHost : ToolWindowPane
    {
        /// <summary>
        /// Created on first access so the control is built only when the shell asks for the window.
        /// </summary>
        TestCompleteResultViewControl resultControl = null;

        /// <summary>
        /// Requires the package singleton to be set before the shell creates this pane.
        /// </summary>
        public TestCompleteResultViewHost() : base(TestCompletePackage.Instance)
        {
        }

        override public System.Windows.Forms.IWin32Window Window
        {
            get { return ResultControl; }
        }

        public TestCompleteResultViewControl ResultControl
        {
            get 
            {
                if (resultControl == null)
                    resultControl = new TestCompleteResultViewControl();
                return resultControl;
            }
        }
    }
}
