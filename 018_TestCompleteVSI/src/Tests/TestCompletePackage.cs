/*
 * Hosts the test type inside Visual Studio. When the shell initializes the package, it records the
 * instance in a static field, offers the STestCompleteTestService service through a creation
 * callback and registers the test editor factory. The class attributes register the test type, its
 * file extension, the result tool window and the service for that test type. TestCompleteTuip
 * later reads Instance to find or create result tool windows.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel.Design;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TestTools.Vsip;

namespace TestComplete.VSI.Tests{
  [
	  Guid("002B5141-747B-46f4-B46B-74F56D21860E"),
	  ProvideLoadKey("standard", "8", "TestComplete", "FensaRex Corp", 500),
	  DefaultRegistryRoot(TestCompleteConsts.DefaultRegistryRoot),
	  ProvideToolWindow(typeof(TestCompleteResultViewHost), Orientation = ToolWindowOrientation.Left, Style = VsDockStyle.MDI),
    ProvideServiceForTestType(typeof(TestCompleteTest), typeof(STestCompleteTestService)),
    RegisterTestType(typeof(TestCompleteTest), typeof(TestCompleteTip), typeof(TestCompleteTestEditorFactory),
      100, new string[] { TestCompleteConsts.TestFileExtension }, new int[] { TestCompleteResource.TestIcon },
      TestCompleteResource.TestName, TestCompleteResource.TestEditorCaption)
  ]
  public class TestCompletePackage: Package
  {
    static private TestCompletePackage instance = null;
    #region Package Members
		protected override void Initialize()
		{
			base.Initialize();
      // Instance returns null until Initialize has run, so code that needs the package's tool
      // windows depends on the package being loaded first.
      instance = this;
      // create services.
      IServiceContainer container = GetService(typeof(IServiceContainer)) as IServiceContainer;
      // OnCreateService builds the service object on the first request for it; the true argument
      // promotes the service beyond this package's own container.
      container.AddService(typeof(STestCompleteTestService), this.OnCreateService, true);
      // register factory, this step need to be taken if a test type is an editor, you can also implement interface IVsEditorFactory here to support editor
      TestCompleteTestEditorFactory factory = new TestCompleteTestEditorFactory();
      this.RegisterEditorFactory(factory);
		}

    protected override void Dispose(bool disposing)
    {
      base.Dispose(disposing); // this line should be executed first in dispose method
    }


    static public TestCompletePackage Instance 
    { 
      get
      {
        return TestCompletePackage.instance;
      }
    }

    #endregion

    #region IBaseExecution Members
    // Every service type other than STestCompleteTestService yields null.
    private object OnCreateService(IServiceContainer container, Type serviceType)
    {
      if (serviceType == typeof(STestCompleteTestService))
      {
        return new TestCompleteTuip(this);
      }
      return null;
    }
    #endregion
  }
}
