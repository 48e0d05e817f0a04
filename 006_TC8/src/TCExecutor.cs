/*
 * Launches the test runner for a solution and captures its console output. TCPath finds the
 * installed runner through the local-machine registry. Execute builds the command line, starts the
 * process with redirected standard output, turns each non-empty line into a TCLogItem and reports
 * success only for exit code zero. Items accumulate in an array that callers read through Log
 * after Execute returns.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.IO;

namespace TC8
{
    public enum TCLogItemType
    {
        itMessage,
        itWarning,
        itError
    }

    /// <summary>
    /// An immutable message paired with the severity the build log should give it.
    /// </summary>
    public class TCLogItem
    {
        string m_Message;
        TCLogItemType m_ItemType;

        public TCLogItem(string Message, TCLogItemType ItemType)
        {
            m_Message = Message;
            m_ItemType = ItemType;
        }

        public string Message
        {
            get { return m_Message; }
        }

        public TCLogItemType ItemType
        {
            get { return m_ItemType; }
        }
    }

    public class TCExecutor
    {
        private string m_SolutionFile;
        private string m_AdditionalOptions;
        private string m_LogFile;
        private bool m_GUIInteractive;
        /// <summary>
        /// Null until Execute runs; reset to an empty array at the start of each run.
        /// </summary>
        private TCLogItem[] m_Log;

        public TCExecutor(string SolutionFile, string AdditionalOptions, string LogFile, bool GUIInteractive) 
        {
            m_SolutionFile = SolutionFile;
            m_AdditionalOptions = AdditionalOptions;
            m_GUIInteractive = GUIInteractive;
            m_LogFile = LogFile;
        }

        public bool Execute()
        {
            m_Log = new TCLogItem[0];

            string ExePath = TCPath(m_GUIInteractive);
            // With no registry entry there is no runner, so this returns false without adding any
            // log item.
            if (ExePath == "") { return false; }

            // The solution path is quoted so it survives spaces; AdditionalOptions is appended
            // verbatim, and a null value concatenates as empty.
            string CmdLine = @"/Run /Exit /ns /SilentMode """ + m_SolutionFile + @""" ";
            CmdLine += m_AdditionalOptions;

            if (!String.IsNullOrEmpty(m_LogFile))
            {
                CmdLine = CmdLine + @" /el:""" +  m_LogFile + @"""";
            }
    
            Process NewProcess = new Process();
            NewProcess.StartInfo.FileName = TCPath(m_GUIInteractive);
            NewProcess.StartInfo.Arguments = CmdLine;
            NewProcess.StartInfo.CreateNoWindow = true;
            // Redirecting output requires UseShellExecute to be false.
            NewProcess.StartInfo.RedirectStandardOutput = true;
            NewProcess.StartInfo.UseShellExecute = false;
      
            try
            {
                if (NewProcess.Start())
                {
                    // Reading to the end of the stream before WaitForExit drains the pipe, so a
                    // process that writes a lot of output cannot block on a full buffer.
                    while(!NewProcess.StandardOutput.EndOfStream)
                    {
                        string line = NewProcess.StandardOutput.ReadLine();
                        if (line != "")
                        {
                            AddLogItem(new TCLogItem(line, TCLogItemType.itMessage));
                        }
                    }
                    NewProcess.WaitForExit();
                    return (NewProcess.ExitCode == 0);
                }
            }
            catch(Win32Exception ex)
            {
                // A Win32Exception here means the process could not be started, for example
                // because the file is missing. The message is kept as an error item and the method
                // returns false, while other exceptions propagate to the caller.
                AddLogItem(new TCLogItem(ex.Message, TCLogItemType.itError));
            }
            finally
            {
                NewProcess.Dispose();
            }
            return false;
        }

        public TCLogItem[] Log
        {
            get { return m_Log; }
        }

        public static string TCPath(bool GUIInteractive)
        {
            string Result = "";
            RegistryKey setupKey;
            // A pointer size of 4 means a 32-bit process; a 64-bit process reads the Wow6432Node
            // branch, where 32-bit installations register.
            if (Marshal.SizeOf(typeof(IntPtr)) == 4)
            {
                if (GUIInteractive)
                {
                    setupKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\FensaRex\Test Complete\8.0\Setup");
                }
                else
                {
                    setupKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\FensaRex\Test Execute\8.0\Setup");
                }
            }
            else
            {
                if (GUIInteractive)
                {
                    setupKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Wow6432Node\FensaRex\Test Complete\8.0\Setup");
                }
                else
                {
                    setupKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Wow6432Node\FensaRex\Test Execute\8.0\Setup");
                }
            }

            if (setupKey != null)
            {
                Result = setupKey.GetValue("Product Path").ToString();

                // Example: a stored path of C:\Tools becomes C:\Tools\ and then has bin\ and the
                // executable name appended; C:\Tools\ is left as it is before appending.
                if (!String.IsNullOrEmpty(Result) && !Result.EndsWith(@"\"))
                {
                    Result += @"\";
                }

                if (GUIInteractive)
                {
                    Result += @"bin\TestComplete.exe";
                }
                else
                {
                     Result += @"bin\TestExecute.exe";
                }
                setupKey.Close();
            }

            return Result;
        }

        private void AddLogItem(TCLogItem item)
        {
            // Grows the array by one on every append and copies the existing items, so output
            // order is preserved.
            TCLogItem[] NewLog = new TCLogItem[m_Log.Length + 1];
            m_Log.CopyTo(NewLog, 0);
            NewLog[m_Log.Length] = item;
            m_Log = NewLog;
        }
    }
}
