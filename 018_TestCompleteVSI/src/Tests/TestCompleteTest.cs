using System;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Exceptions;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TestTools.Common.Xml;
using System.Xml.Serialization;
using TestComplete.VSI;
using System.IO;

namespace TestComplete.VSI.Tests
{
  /// <summary>
  /// Test element stored in .tc8test files: project file path, client application, and a snapshot
  /// of the project's test tree with enabled flags and its hash.
  /// </summary>
  [Serializable]
  [Guid(TestCompleteConsts.TestTypeID)]
  public class TestCompleteTest : TestElement, IXmlTestStoreCustom
  {
    [PersistenceElementName("TestComplete_Project_File")]
    private string projectFile = "";

    [PersistenceElementName("Configuration")]
    private TestsConfiguration config = new TestsConfiguration();

    [PersistenceElementName("clientApp")]
    private TCClientApp clientApp = TCClientApp.TestComplete;    

    /// <summary>
    /// Excluded from serialization; true only while DeserializeTestData fills the fields.
    /// </summary>
    [NonSerialized]
    private bool loading = false;
        

    #region Constructor
    /// <summary>
    /// Creates a new test element.
    /// </summary>
    public TestCompleteTest()
      : base("TestComplete 4.0. Test", "" )
    {
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="copy"></param>
    public TestCompleteTest(TestCompleteTest copy)
        : base(copy)
    {
        // Copied explicitly so the after-run clone carries the same id as the in-run element.
        this.m_id = copy.m_id;
        this.projectFile = copy.projectFile;
        this.clientApp = copy.clientApp;
        // Deep copy, so changing enabled flags on a clone leaves the source tree untouched.
        this.config = new TestsConfiguration(copy.config);
    }

    #endregion

    #region TestElement Members

    /// <summary>
    /// Gets or sets whether the element should be opened readonly. 
    /// ReadOnly is always false for a TestCompleteTest
    /// </summary>
    public override bool ReadOnly
    {
      get
      {
        return false;
      }
      set
      {
        throw new EqtException(@"The ReadOnly property of the TestCompleteTest object cannot be changed.");
      }
    }

    /// <summary>
    /// Gets the test type description for TestCompleteTest
    /// </summary>
    public override TestType TestType
    {
      get
      {
        return GlobalTestType;
      }
    }

    /// <summary>
    /// Standard ICloneable interface.
    /// Used to make after-run copies of in-run TestElement objects.
    /// </summary>
    /// <returns></returns>
    public override object Clone()
    {
      return new TestCompleteTest(this);
    }

    /// <summary>
    /// This property gets the ".Net Test Adapter class name" for the 
    /// test type, which will be referenced when creating an
    /// instance of a Test Type. This property is called by the
    /// Test Controller when loading the adapter.
    /// </summary>
    public override string Adapter
    {
      get
      {
        return typeof(TestCompleteTestAdapter).AssemblyQualifiedName;
      }
    }

    /// <summary>
    /// Returns whether this test can be aggregrated in a Test Run.
    /// This must be true if the Test Type is to be run.
    /// </summary>
    public override bool CanBeAggregated
    {
      get
      {
        return true;
      }
    }

    /// <summary>
    /// Returns a string that is the name of the Controller plugin assembly loaded in the controller
    /// </summary>
    public override string ControllerPlugin
    {
      get { return null; }
    }
    #endregion

    #region IXmlTestStoreCustom Members

    /// <summary>
    /// Name of an element containing and enclosing all elements for a test.
    /// </summary>
    public string ElementName
    {
      get { return this.GetType().Name; }
    }

    /// <summary>
    /// Namespace for the elements used to store a test.
    /// </summary>
    public string NamespaceUri
    {
      get { return TestCompleteConsts.XmlNamespaceUri; }
    }

    #endregion

    #region Internal Members
    /// <summary>
    /// Global test type definition for TestCompleteTest
    /// </summary>
    public static readonly TestType GlobalTestType = new TestType(typeof(TestCompleteTest).GUID);

    /// <summary>
    /// Path to project file.
    /// </summary>
    internal string TestCompleteProjectFile
    {
      get
      {
        return this.projectFile;
      }
      set
      {
        string err;

        // Assigning the same path does nothing. Outside loading, a new path is accepted only if
        // its project config can be read, which replaces the tree and hash; otherwise an
        // EqtException with the reason is thrown and the path stays unchanged. While loading, the
        // path is taken as is, so the stored tree survives.
        if (this.projectFile != value)
        {
          err = "";
          if (!this.loading)
          {
              if (this.UpdateConfig(value, ref err))
                this.projectFile = value;
              else
                  throw new EqtException(err);
          }
          else
            this.projectFile = value;
        }
      }
    }

    /// <summary>
    /// Integration configuration
    /// </summary>
    internal TestsConfiguration Configuration
    {
        get
        {
        return this.config;
        }
    }

    internal TCClientApp ClientApp
    {
        get
        {
            return this.clientApp;
        }
        set
        {
            this.clientApp = value;
        }
    }


    /// <summary>
    /// Check is current config is valid for tcConfig.
    /// </summary>
    /// <param name="tcConfig"></param>
    /// <returns></returns>
    internal bool IsConfigMismatch(ItcTestIntegrationConfig tcConfig)
    {
      // The hash is the only check, so a changed project test tree is detected only if it changes
      // the hash.
      return tcConfig.GetConfigHash() != this.config.ConfigHash;
    }

    /// <summary>
    /// Replaces tree, hash and path from the project. Returns false with errorString set when the
    /// file is missing, the connector does not initialize, or the project config cannot be read;
    /// nothing changes then. The connector is disposed on every path.
    /// </summary>
    internal bool UpdateConfig(string newProjectfile, ref string errorString)
    {
        if (!File.Exists(newProjectfile))
        {
            errorString = string.Format("File {0} not exists.", newProjectfile);
            return false;
        }

      using (TestCompleteConnector connector = new TestCompleteConnector( this.clientApp))
      {
        if (!connector.Initialized)
        {
          errorString = string.Format(TestCompleteConsts.CannotInitializeProduct, TestCompleteConsts.GetProductName(this.clientApp));
          return false;
        }
        
        ItcTestIntegrationConfig tcConfig = null;
        if (connector.GetProjectConfig(newProjectfile, ref tcConfig, ref errorString))
        {
          this.config = new TestsConfiguration(tcConfig);
          this.projectFile = newProjectfile;
          return true;
        }
        return false;
      }
    }


    /// <summary>
    /// Re-reads the current path, so the stored enabled flags are replaced by the project's own.
    /// </summary>
    internal bool UpdateConfig(ref string errorString)
    {
      return this.UpdateConfig(this.TestCompleteProjectFile, ref errorString);
    }

    internal bool Loading
    {
      get
      {
        return this.loading;
      }
      set
      {
        this.loading = value;
      }
    }
    #endregion
  }

}
