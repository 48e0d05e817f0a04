// Stand-in for the Visual Studio test framework (Microsoft.VisualStudio.TestTools.*, not served):
// only the members that the test-type package of 018 calls. Visual Studio, its host, is not
// rebuilt: the TUIP, editor factory and editor control classes here do the host's part that the
// package's code relies on. XmlTestWriter / XmlTestReader really write and read a test element's
// persisted fields (all instance fields but [NonSerialized] ones, named by PersistenceElementName
// where given) as XML.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Common.Xml;

namespace Microsoft.VisualStudio.TestTools.Exceptions
{
    public class EqtException : Exception
    {
        public EqtException(string message) : base(message) { }
    }
}

namespace Microsoft.VisualStudio.TestTools.Common
{
    [AttributeUsage(AttributeTargets.Field)]
    public sealed class PersistenceElementNameAttribute : Attribute
    {
        public PersistenceElementNameAttribute(string name) { Name = name; }
        public string Name { get; }
    }

    [Serializable]
    public class TestType
    {
        public TestType(Guid id) { Id = id; }
        public Guid Id { get; }
    }

    [Serializable]
    public class TestId
    {
        [PersistenceElementName("id")]
        Guid id = Guid.NewGuid();
        public Guid Id => id;
    }

    public class ProjectData { }

    public interface IWarningHandler { }

    public interface ITmi { }

    public interface ITestElement : ICloneable
    {
        TestId Id { get; }
        string Name { get; set; }
        string Storage { get; set; }
        ProjectData ProjectData { get; set; }
        TestType TestType { get; }
    }

    [Serializable]
    public abstract class TestElement : ITestElement
    {
        protected TestId m_id = new TestId();
        [PersistenceElementName("name")]
        string name;
        [PersistenceElementName("description")]
        string description;
        [NonSerialized]
        string storage;
        [NonSerialized]
        ProjectData projectData;

        protected TestElement() { }
        protected TestElement(string name, string description) { this.name = name; this.description = description; }
        protected TestElement(TestElement copy) : this(copy.name, copy.description) { storage = copy.storage; projectData = copy.projectData; }

        public TestId Id => m_id;
        public string Name { get => name; set => name = value; }
        public string Description => description;
        public string Storage { get => storage; set => storage = value; }
        public ProjectData ProjectData { get => projectData; set => projectData = value; }
        public abstract bool ReadOnly { get; set; }
        public abstract TestType TestType { get; }
        public abstract object Clone();
        public abstract string Adapter { get; }
        public abstract bool CanBeAggregated { get; }
        public abstract string ControllerPlugin { get; }
    }

    public enum TestOutcome { Error, Failed, Timeout, Aborted, Inconclusive, PassedButRunAborted, NotRunnable, NotExecuted, Disconnected, Warning, Passed, Completed, InProgress, Pending }

    [Serializable]
    public abstract class TestResultMessage
    {
        [PersistenceElementName("id")]
        Guid id = Guid.NewGuid();
        public Guid Id => id;
    }

    [Serializable]
    public abstract class TestResult : TestResultMessage, ICloneable
    {
        protected TestResult() { }
        protected TestResult(string computerName, Guid runId, ITestElement test) { ComputerName = computerName; RunId = runId; Test = test; }
        protected TestResult(TestResult copy)
        {
            ComputerName = copy.ComputerName; RunId = copy.RunId; Test = copy.Test; Outcome = copy.Outcome; ErrorMessage = copy.ErrorMessage;
            StdErr = copy.StdErr; StartTime = copy.StartTime; EndTime = copy.EndTime; Duration = copy.Duration;
        }

        public string ComputerName { get; private set; }
        public Guid RunId { get; private set; }
        public ITestElement Test { get; private set; }
        public TestOutcome Outcome { get; set; }
        public string ErrorMessage { get; set; }
        public string StdErr { get; set; }
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public TimeSpan Duration { get; set; }
        public abstract object Clone();

        /// <summary>Reads the result's own fields from the element's attributes.</summary>
        public virtual void Load(XmlElement element, XmlTestStoreParameters parameters)
        {
            // Only the computer name, outcome and error message round-trip here: standard error,
            // start and end times, duration, run id and test are neither read nor written, whereas
            // the framework's results also persist their timings. A missing outcome attribute
            // reads as an empty string, which Enum.Parse rejects with an ArgumentException.
            ComputerName = element.GetAttribute("computerName");
            Outcome = (TestOutcome)Enum.Parse(typeof(TestOutcome), element.GetAttribute("outcome"));
            ErrorMessage = element.GetAttribute("errorMessage");
        }

        public virtual void Save(XmlElement element, XmlTestStoreParameters parameters)
        {
            element.SetAttribute("computerName", ComputerName);
            element.SetAttribute("outcome", Outcome.ToString());
            element.SetAttribute("errorMessage", ErrorMessage ?? "");
        }
    }

    public interface ITip
    {
        TestType TestType { get; }
        ICollection Load(string strLocation, ProjectData projectData, IWarningHandler warningHandler);
        void Save(ITestElement[] rgTests, string strLocation, ProjectData projectData);
        TestResult MergeResults(TestResult inMemory, TestResultMessage fromTheWire);
        void Unload(string location, IWarningHandler warningHandler);
        void Reset();
        void BeforeRemoveTestRun(Guid runId);
    }
}

namespace Microsoft.VisualStudio.TestTools.Common.Xml
{
    public class XmlTestStoreParameters { }

    public interface IXmlTestStoreCustom
    {
        string ElementName { get; }
        string NamespaceUri { get; }
    }
}

namespace Microsoft.VisualStudio.TestTools.Common
{
    /// <summary>Writes test elements with their persisted fields to an XML file.</summary>
    public class XmlTestWriter
    {
        public void Write(string location, ITestElement[] tests)
        {
            var document = new XmlDocument();
            XmlElement root = document.CreateElement("Tests");
            document.AppendChild(root);
            foreach (ITestElement test in tests)
            {
                var custom = test as IXmlTestStoreCustom;
                XmlElement element = custom != null ? document.CreateElement(custom.ElementName, custom.NamespaceUri) : document.CreateElement("Test");
                root.AppendChild(element);
                WriteObject(element, test);
            }
            document.Save(location);
        }

        internal static IEnumerable<FieldInfo> Persisted(Type type)
        {
            for (; type != null && type != typeof(object); type = type.BaseType)
                foreach (FieldInfo f in type.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    if (!f.IsNotSerialized && !typeof(Delegate).IsAssignableFrom(f.FieldType))
                        yield return f;
        }

        internal static string Name(FieldInfo field) => field.GetCustomAttribute<PersistenceElementNameAttribute>()?.Name ?? field.Name;

        static void WriteObject(XmlElement element, object value)
        {
            element.SetAttribute("type", value.GetType().AssemblyQualifiedName);
            if (value is IConvertible || value is Guid)
                element.InnerText = Convert.ToString(value, CultureInfo.InvariantCulture);
            else if (value is IList list)
                foreach (object item in list)
                    WriteChild(element, "item", item);
            else
                foreach (FieldInfo field in Persisted(value.GetType()))
                    WriteChild(element, Name(field), field.GetValue(value));
        }

        static void WriteChild(XmlElement parent, string name, object value)
        {
            if (value == null) return;
            XmlElement child = parent.OwnerDocument.CreateElement(name, parent.NamespaceURI);
            parent.AppendChild(child);
            WriteObject(child, value);
        }
    }

    /// <summary>Reads back what XmlTestWriter wrote.</summary>
    public class XmlTestReader
    {
        public object[] Read(string location)
        {
            var document = new XmlDocument { XmlResolver = null };
            document.Load(location);
            return document.DocumentElement.ChildNodes.OfType<XmlElement>().Select(ReadObject).ToArray();
        }

        static object ReadObject(XmlElement element)
        {
            Type type = Type.GetType(element.GetAttribute("type"), true);
            if (type.IsEnum) return Enum.Parse(type, element.InnerText);
            if (type == typeof(Guid)) return new Guid(element.InnerText);
            if (typeof(IConvertible).IsAssignableFrom(type)) return Convert.ChangeType(element.InnerText, type, CultureInfo.InvariantCulture);
            object value = Activator.CreateInstance(type, true);
            if (value is IList list)
            {
                foreach (XmlElement item in element.ChildNodes.OfType<XmlElement>())
                    list.Add(ReadObject(item));
                return value;
            }
            foreach (FieldInfo field in XmlTestWriter.Persisted(type))
            {
                XmlElement child = element.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == XmlTestWriter.Name(field));
                field.SetValue(value, child != null ? ReadObject(child) : null);
            }
            return value;
        }
    }
}

namespace Microsoft.VisualStudio.TestTools.Execution
{
    public class TestRun
    {
        public Guid Id { get; } = Guid.NewGuid();
    }

    public class RunConfiguration
    {
        public TestRun TestRun { get; } = new TestRun();
    }

    public class RunContextVariables
    {
        readonly Dictionary<string, object> objects = new Dictionary<string, object>();
        public void AddObject(string name, object value) => objects[name] = value;
        public object GetObject(string name) => objects.TryGetValue(name, out object value) ? value : null;
    }

    public interface IRunContext
    {
        RunConfiguration RunConfig { get; }
        RunContextVariables RunContextVariables { get; }
    }

    public interface ITestResultSink
    {
        void AddResult(TestResultMessage result);
    }

    public interface ITestContext
    {
        ITestResultSink ResultSink { get; }
    }
}

namespace Microsoft.VisualStudio.TestTools.TestAdapter
{
    using Microsoft.VisualStudio.TestTools.Execution;

    public interface IBaseAdapter
    {
        void Initialize(IRunContext runContext);
        void ReceiveMessage(object obj);
        void PreTestRunFinished(IRunContext runContext);
        void Cleanup();
        void StopTestRun();
        void AbortTestRun();
        void PauseTestRun();
        void ResumeTestRun();
    }

    public interface ITestAdapter : IBaseAdapter
    {
        void Run(ITestElement testElement, ITestContext testContext);
    }
}

namespace Microsoft.VisualStudio.TestTools.Vsip
{
    public interface IRunConfigurationCustomEditor { }

    public class UIBlob
    {
        public object VSHierarchy { get; set; }
        public uint ItemId { get; set; }
    }

    /// <summary>The test type's user-interface provider, which Visual Studio asks to show editors and results.</summary>
    public abstract class BaseTuip
    {
        protected BaseTuip(IServiceProvider serviceProvider) { ServiceProvider = serviceProvider; }
        protected IServiceProvider ServiceProvider { get; }
        public abstract void InvokeEditor(UIBlob uiBlob, ITestElement test);
        public abstract void InvokeResultViewer(TestResultMessage result);
        public abstract void CloseResultViewer(TestResultMessage result);
        public abstract IRunConfigurationCustomEditor RunConfigurationEditor { get; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class RegisterTestTypeAttribute : Attribute
    {
        /// <summary>
        /// Every argument is discarded and nothing registers the test type here. In Visual Studio
        /// this attribute's values go into the package's registration.
        /// </summary>
        public RegisterTestTypeAttribute(Type testType, Type tip, Type editorFactory, int nameId, string[] extensions, int[] iconIds, int descriptionId, int editorCaptionId) { }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class ProvideServiceForTestTypeAttribute : Attribute
    {
        /// <summary>
        /// Arguments are discarded here as well, so no service is registered for the test type.
        /// </summary>
        public ProvideServiceForTestTypeAttribute(Type testType, Type service) { }
    }

    /// <summary>Creates the editor window of a test file that Visual Studio opens.</summary>
    public abstract class EditorFactory : Microsoft.VisualStudio.Shell.Interop.IVsEditorFactory
    {
        public Microsoft.VisualStudio.OLE.Interop.IServiceProvider VSServiceProvider { get; private set; }
        protected abstract string EditorCaption { get; }
        protected abstract Guid GuidCmdUI { get; }
        protected abstract Microsoft.VisualStudio.Shell.WindowPane CreateEditor(string monikerDocument);

        public int SetSite(Microsoft.VisualStudio.OLE.Interop.IServiceProvider psp)
        {
            VSServiceProvider = psp;
            return 0;
        }

        public int CreateEditorInstance(uint grfCreateDoc, string pszMkDocument, string pszPhysicalView, Microsoft.VisualStudio.Shell.Interop.IVsHierarchy pvHier, uint itemid, IntPtr punkDocDataExisting,
            out IntPtr ppunkDocView, out IntPtr ppunkDocData, out string pbstrEditorCaption, out Guid pguidCmdUI, out int pgrfCDW)
        {
            Microsoft.VisualStudio.Shell.WindowPane pane = CreateEditor(pszMkDocument);
            ppunkDocView = ppunkDocData = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(pane);
            pbstrEditorCaption = EditorCaption;
            pguidCmdUI = GuidCmdUI;
            pgrfCDW = 0;
            return 0;
        }

        public int MapLogicalView(ref Guid rguidLogicalView, out string pbstrPhysicalView)
        {
            pbstrPhysicalView = null;
            return 0;
        }

        public int Close() => 0;
    }
}

namespace Microsoft.VisualStudio.TestTools.Tips.TuipPackage
{
    /// <summary>The editor of one test element; HandleChange marks the test changed.</summary>
    public abstract class TuipEditorControl : UserControl
    {
        protected TuipEditorControl(Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider) { }

        public ITestElement TestInEditing { get; private set; }
        public bool IsDirty { get; private set; }
        public abstract string FileExtension { get; }
        public abstract string FilterName { get; }

        /// <summary>Opens the test in the editor, as Visual Studio does when the test file is opened.</summary>
        public void Edit(ITestElement test)
        {
            LoadTest(test);
            IsDirty = false;
        }

        protected virtual void LoadTest(ITestElement test) => TestInEditing = test;
        protected virtual void HandleChange() => IsDirty = true;
    }

    public class TuipEditorWindowPane : Microsoft.VisualStudio.Shell.WindowPane
    {
        readonly TuipEditorControl control;
        public TuipEditorWindowPane(Guid editorFactory, TuipEditorControl control, Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider) { this.control = control; }
        public override IWin32Window Window => control;
    }
}
