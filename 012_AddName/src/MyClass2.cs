using System.Runtime.InteropServices;
using FensaRex.TestComplete;
using Microsoft.VisualBasic.CompilerServices;

namespace AddName
{
    public interface IMyInt2
    {
        void Method2_1();
        void Method2_2(string Param1);
    }

    /// <summary>
    /// Must be COM-visible so CreateWrapper can expose its methods to test scripts.
    /// </summary>
    [ComVisible(true)]
    public class TMyClass2: IMyInt2
    {
        public void Method2_1()
        {
            ShowMessage("Method2_1 is called.", false);
        }
        public void Method2_2(string Param1)
        {
            ShowMessage("Method2_2 is called: " + Param1, true);
        }
        /// <summary>
        /// asMessage chooses the log entry type: true writes a normal message, false an error entry, so
        /// Method2_1 always logs as an error.
        /// </summary>
        void ShowMessage(string Msg, bool asMessage)
        {
            object log = NewLateBinding.LateGet(Connect.TC(), null, "Log", new object[0], null, null, null);
            if (asMessage)
            {
                NewLateBinding.LateCall(log, null, "Message", new object[] { Msg }, null, null, null, true);
            }
            else
            {
                NewLateBinding.LateCall(log, null, "Error", new object[] { Msg }, null, null, null, true);
            }
        }
    }
}
