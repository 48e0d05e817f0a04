/*
 * Runs one test element per Run call by driving the external tool through TestCompleteConnector.
 * It opens the stored project, checks that the project's integration config still matches the
 * stored hash, applies the stored enabled flags, runs the project suite, waits for it, and turns
 * the exported log and error count into an outcome. Any exception inside Run becomes a Failed
 * result, and the tool's config and run mode are restored afterwards. The connector is stored in
 * the run context variables so that StopTestRun and AbortTestRun can stop the suite that Run
 * started.
 */
using System;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Execution;
using Microsoft.VisualStudio.TestTools.TestAdapter;
using TestComplete.VSI;
using System.Runtime.InteropServices;
using System.IO;
using System.Threading;
using System.Diagnostics;

namespace TestComplete.VSI.Tests
{
  /// <summary>
  /// Класс, описывающий адаптер к TestComplete 
  /// </summary>

  sealed internal class TestCompleteTestAdapter: ITestAdapter, IBaseAdapter
  {
    /// <summary>
    /// Key under which Run stores the live connector in the run context variables, and under which
    /// StopTestRun and AbortTestRun look it up.
    /// </summary>
    const string ConnectorVariableName = "conector";

    // Execution Context of a test run
    private IRunContext m_runContext;

    // Id of the current test run
    private Guid m_runId;

    public TestCompleteTestAdapter()
    {
    }


    #region ITestAdapter Members

    public void Initialize(IRunContext runContext)
    {
      m_runContext = runContext;

      // get current run id from runContext
      m_runId = Guid.Empty;
      // The run id stays Guid.Empty when the context, its run config or its test run is missing;
      // the value is passed to every result that Run creates.
      if (!(m_runContext == null || m_runContext.RunConfig == null || m_runContext.RunConfig.TestRun == null))
      {
        m_runId = m_runContext.RunConfig.TestRun.Id;
      }
    }

    public void ReceiveMessage(object obj)
    {
    }

    public void PreTestRunFinished(IRunContext runContext)
    {
    }

    public void Run(ITestElement testElement, ITestContext testContext)
    {
      TestCompleteTest tcTest = testElement as TestCompleteTest;
      TestCompleteResult result = new TestCompleteResult(Environment.MachineName, m_runId, tcTest);

      Stopwatch stopwatch = new Stopwatch();
      try
      {
        result.StartTime = DateTime.UtcNow;
        stopwatch.Start();

          using (TestCompleteConnector connector = new TestCompleteConnector(tcTest.ClientApp))
        {
          // The connector is registered before the initialization check, so a stop request can
          // find it as soon as Run has created it.
          this.m_runContext.RunContextVariables.AddObject(ConnectorVariableName, connector);

          if (!connector.Initialized)
          {
            string errorString = string.Format(TestCompleteConsts.CannotInitializeProduct, TestCompleteConsts.GetProductName(tcTest.ClientApp));
            throw new ApplicationException(errorString);
          }

          string projectFile = tcTest.TestCompleteProjectFile;

          // Restored in the inner finally so the tool returns to its previous run mode, also when
          // the project is missing, fails to open or has changed.
          TaqRunMode oldRunMode = connector.BaseManager.RunMode;

            connector.BaseManager.RunMode = TaqRunMode.rmHeadless;

            ItcTestIntegrationManager tiManager = null;
            ItcTestIntegrationConfig oldConfig = null;
            ItcTestIntegrationConfig tcConfig = null;
            try
            {
              if (!File.Exists(tcTest.TestCompleteProjectFile))
                throw new ApplicationException(
                  string.Format("File not found {0}", tcTest.TestCompleteProjectFile));

              if (!connector.ProjectSuiteManager.Open(tcTest.TestCompleteProjectFile))
                throw new ApplicationException(
                  string.Format("Cannot open project {0}", tcTest.TestCompleteProjectFile));

              tiManager = (ItcTestIntegrationManager)connector.IntegrationManager;

              // The config is fetched twice: oldConfig is kept untouched so the finally block can
              // restore it, while tcConfig receives the stored enabled flags.
              oldConfig = tiManager.GetTestConfig();
              tcConfig = tiManager.GetTestConfig();

              // A differing hash means the project's tests no longer match the stored tree, so the
              // run is aborted rather than applying flags saved for a different config.
              if (tcTest.Configuration.ConfigHash != oldConfig.GetConfigHash())
                  throw new ApplicationException(
                      string.Format("TestComplete project {0} changed.", projectFile));

              tcTest.Configuration.ApplyToConfig(tcConfig);
              tiManager.SetTestConfig(tcConfig);

              connector.IntegrationManager.RunProjectSuite();
              // Polls once per second and has no timeout of its own.
              while (connector.IntegrationManager.IsRunning())
              {
                Thread.Sleep(1000);
              }

              //check results
              string logPath = Path.GetTempFileName();
              // GetTempFileName creates an empty file; deleting it first lets the File.Exists
              // check below show whether the export actually wrote a log.
              File.Delete(logPath);
              tiManager.ExportLastResult(TestCompleteConsts.ExportResultAdapter, logPath, true);
              if (File.Exists(logPath))
              {
                  result.ResultFileName = logPath;
                  File.Delete(logPath);

                  string description = "";
                  int errors = 0;
                  int warnings = 0;
                  tiManager.GetLastLogDescription(ref description, ref errors, ref warnings);
                  // Only the error count decides the outcome. For example, 0 errors and 5 warnings
                  // is Passed, while 1 error is Failed with the standard error message.
                  if (errors > 0)
                  {
                      result.ErrorMessage = TestCompleteConsts.TestCompleteResultHasError;
                      result.Outcome = TestOutcome.Failed;
                  }
                  else
                  result.Outcome = TestOutcome.Passed;

              }
              else 
              {
                  // When no log was exported, the outcome is Error rather than Failed, and the
                  // message includes the connector's silent log path.
                  result.ErrorMessage = string.Format(TestCompleteMessages.NoResults, connector.SilentLogPath);
                  result.Outcome = TestOutcome.Error;
              }
            }
            finally
            {
                // oldConfig is set only after tiManager, so a non-null oldConfig means tiManager
                // is usable. The original config goes back before the run mode is restored.
                if (oldConfig != null)
                    tiManager.SetTestConfig(oldConfig);
                connector.BaseManager.RunMode = oldRunMode;

                if (oldConfig != null)
                {
                    Marshal.ReleaseComObject(oldConfig);
                    oldConfig = null;
                }

                if (tcConfig != null)
                {
                    Marshal.ReleaseComObject(tcConfig);
                    tcConfig = null;
                }

                if (tiManager != null)
                {
                    tiManager = null;
                }
            }
        }
      }
      catch (Exception exc)
      {
        // Any exception ends as Failed, including a missing project file, a failed open, a config
        // mismatch or an uninitialized connector. Its message goes into both ErrorMessage and
        // StdErr.
        result.Outcome = TestOutcome.Failed;
          result.ErrorMessage = exc.Message;
          result.StdErr = exc.Message;
      }
      finally
      {
        // Timing is filled in on both success and failure, and the result is reported to the sink
        // below in either case.
        stopwatch.Stop();
        result.EndTime = DateTime.UtcNow;
        result.Duration = stopwatch.Elapsed;
      }
      testContext.ResultSink.AddResult(result);
    }

    public void Cleanup()
    {
    }

    public void StopTestRun()
    {
      // Does nothing until Initialize has supplied a context, or when no connector has been stored
      // under the key.
      if (this.m_runContext != null)
      {
        TestCompleteConnector connector = (TestCompleteConnector)this.m_runContext.RunContextVariables.GetObject(ConnectorVariableName);
        if (connector != null)
        {
            if (connector.Initialized)
                connector.IntegrationManager.Stop();
        }
      }
    }

    /// <summary>
    /// Abort works the same way as StopTestRun: it stops the suite through the stored connector.
    /// </summary>
    public void AbortTestRun()
    {
        if (this.m_runContext != null)
        {
            TestCompleteConnector connector = (TestCompleteConnector)this.m_runContext.RunContextVariables.GetObject(ConnectorVariableName);
            if (connector != null)
            {
                if (connector.Initialized)
                    connector.IntegrationManager.Stop();
            }
        }
    }

    public void PauseTestRun()
    {
    }

    public void ResumeTestRun()
    {
    }

    #endregion
  }

    public class EAQConnectorException : Exception
    {
        public EAQConnectorException(string message)
            : base(message) { }
    }

}
