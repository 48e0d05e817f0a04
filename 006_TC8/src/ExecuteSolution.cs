/*
 * Runs a test solution as an MSBuild task. It logs its inputs, checks the optional exported-log
 * path and hands the settings to TCExecutor. It then replays the executor's captured output into
 * the build log by severity. Succeeded reports the run's outcome, while the task's own return
 * value depends on StopIfFail, so a failed run can let the build continue with only a warning.
 */
using System;
using Microsoft.Build.Utilities;
using Microsoft.Build.Framework;
using System.IO;

namespace TC8
{
    public class ExecuteSolution : Task
    {
        private string m_SolutionFile;
        private string m_LogFile;
        private bool m_Succeeded;
        private string m_AdditionalOptions;
        /// <summary>
        /// Defaults to true, so a failed run fails the build unless the project sets this to false.
        /// </summary>
        private bool m_StopIfFail = true;
        /// <summary>
        /// Defaults to true, which selects the interactive executable; false selects the
        /// non-interactive one through TCExecutor.TCPath.
        /// </summary>
        private bool m_GUIInteractive = true;

        public ExecuteSolution()
            : base()
        {
        }

        [Required]
        public string SolutionFile
        {
            set
            {
                m_SolutionFile = value;
            }
            get
            {
                return m_SolutionFile;
            }
        }

        public bool StopIfFail
        {
            set { m_StopIfFail = value; }
            get { return m_StopIfFail; }
        }

        public string AdditionalOptions
        {
            get { return m_AdditionalOptions; }
            set { m_AdditionalOptions = value; }
        }

        public string LogFile
        {
            get { return m_LogFile; }
            set { m_LogFile = value; }
        }

        public bool GUIInteractive
        {
            get { return m_GUIInteractive; }
            set { m_GUIInteractive = value; }
        }


        /// <summary>
        /// Reports the outcome of the run itself, even when Execute returns true because StopIfFail
        /// is off.
        /// </summary>
        [Output]
        public bool Succeeded
        {
            get { return m_Succeeded; }
        }

        public override bool Execute()
        {
            try
            {
                Log.LogMessage("Executing Solution: " + m_SolutionFile);
                Log.LogMessage("Executable: " + TCExecutor.TCPath(m_GUIInteractive));
                Log.LogMessage("Additional options: " + m_AdditionalOptions);

                if (!String.IsNullOrEmpty(m_LogFile))
                {
                    try
                    {
                        // A relative path only produces a warning: execution continues and the
                        // path is still passed to the executor. IsPathRooted can throw
                        // ArgumentException on a malformed path, and that case fails the task.
                        if (!Path.IsPathRooted(m_LogFile))
                        {
                            Log.LogWarning(TaskMessages.RelativeLogPathError);
                        }
                    }
                    catch (ArgumentException)
                    {
                        Log.LogError(TaskMessages.InvalidLogPathError);
                        m_Succeeded = false;
                        return false;
                    }
                }                

                TCExecutor tcExec = new TCExecutor(m_SolutionFile, m_AdditionalOptions, m_LogFile, m_GUIInteractive);
                m_Succeeded = tcExec.Execute();
                if (tcExec.Log != null)
                {
                    // Each captured item keeps its severity: process output arrives as messages
                    // and launch failures arrive as errors.
                    foreach (TCLogItem item in tcExec.Log)
                    {
                        switch (item.ItemType)
                        {
                            case TCLogItemType.itError: Log.LogError(item.Message); break;
                            case TCLogItemType.itWarning: Log.LogWarning(item.Message); break;
                            case TCLogItemType.itMessage: Log.LogMessage(item.Message); break;
                        }
                    }
                }
                // Example: with exit code 1 and StopIfFail true, this logs an error and returns
                // false; with StopIfFail false, it falls through, logs a warning and returns true.
                if (!m_Succeeded && m_StopIfFail)
                {
                    Log.LogError("Execution failed");
                    return m_Succeeded;
                }

                if (m_Succeeded)
                {
                    Log.LogMessage(TaskMessages.TestsExecutionSuccessMsg);
                }
                else
                {
                    Log.LogWarning(TaskMessages.TestsExecutionFailedError);
                }                
                return true;
            }
            catch (System.Exception exc)
            {
                // Any exception TCExecutor does not handle itself ends up here and fails the task,
                // with the stack trace logged.
                Log.LogErrorFromException(exc, true);
                return false;
            }
        }
    }
}
