/*
 * Provides the UI service for the test type: opening a test opens its project item in an editor,
 * and viewing a result loads it into a result tool window. A static table maps result ids to tool
 * window instance ids, so showing the same result again reuses its window, while CloseResultViewer
 * drops the mapping.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualStudio.TestTools.Vsip;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.Shell.Interop;
using TestComplete.VSI.Properties;
using Microsoft.VisualStudio.Shell;
using System.Globalization;

namespace TestComplete.VSI.Tests
{
  public class TestCompleteTuip : BaseTuip, STestCompleteTestService
  {
    #region Private Members

    // Mapping between result ID's and Debug Result window instance id.
    private static System.Collections.Hashtable resultWindowMapping = new System.Collections.Hashtable();
    /// <summary>
    /// Next tool window instance id; ids only grow and are never handed out twice.
    /// </summary>
    private static int idNext = 0;

    #endregion

    #region Constructor
    /// <summary>
    /// .ctor
    /// </summary>
    /// <param name="serviceProvider"></param>
    public TestCompleteTuip(IServiceProvider serviceProvider) : base(serviceProvider) 
    {
    }
    #endregion

    #region BaseTuip Members

    /// <summary>
    /// Show editor, step into editor.
    /// </summary>
    /// <param name="uiBlob"></param>
    /// <param name="test"></param>
    public override void InvokeEditor(UIBlob uiBlob, ITestElement test)
    {
      IVsProject3 project = uiBlob.VSHierarchy as IVsProject3;
      IVsWindowFrame windowFrame;
      Guid primaryViewGuid = Guid.Empty;
      // Guid.Empty requests the item's primary view.
      project.OpenItem(uiBlob.ItemId, ref primaryViewGuid, IntPtr.Zero, out windowFrame);
    }

    /// <summary>
    /// Show result.
    /// </summary>
    /// <param name="result"></param>
    public override void InvokeResultViewer(TestResultMessage result)
    {
      TestCompleteResult tcResult = result as TestCompleteResult;
      // Results of another type, or results whose result file no longer exists, are ignored
      // silently.
      if (tcResult == null)
      {
          return;
      }
      if (!System.IO.File.Exists(tcResult.ResultFileName))
      {
          return;
      }

      int instanceID = -1;
      // The table holds boxed values, hence the parse. For example, the first two results get ids
      // 0 and 1, and showing the first result again reuses window 0.
      if (resultWindowMapping.ContainsKey(result.Id))
        instanceID = int.Parse(resultWindowMapping[result.Id].ToString(), CultureInfo.InvariantCulture);
      else
        instanceID = idNext++;

      // The true argument creates the window when no window with this instance id exists yet.
      ToolWindowPane window = TestCompletePackage.Instance.FindToolWindow(typeof(TestCompleteResultViewHost), instanceID, true);
      TestCompleteResultViewHost resultViewerHost = window as TestCompleteResultViewHost;
      resultViewerHost.ResultControl.LoadResult(tcResult);
      // Get the underlying IVsWindowFrame object.
      ((IVsWindowFrame)resultViewerHost.Frame).SetProperty((int)__VSFPROPID.VSFPROPID_Caption, tcResult.Test.Name);
      ((IVsWindowFrame)resultViewerHost.Frame).Show();

      if (!resultWindowMapping.ContainsKey(result.Id))
        resultWindowMapping.Add(result.Id, instanceID);
    }

    /// <summary>
    /// Close result.
    /// </summary>
    /// <param name="result"></param>
    public override void CloseResultViewer(TestResultMessage result)
    {
      // Removing an id that was never mapped does nothing, and the freed instance id is not reused
      // by later results.
      resultWindowMapping.Remove(result.Id);
    }

    /// <summary>
    /// Return a run config editor.
    /// </summary>
    public override IRunConfigurationCustomEditor RunConfigurationEditor
    {
      get
      {
        return null;
      }
    }

    #endregion
  }
}
