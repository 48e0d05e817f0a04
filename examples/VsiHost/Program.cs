// Does Visual Studio's part for the test-type package of 018: saves and loads a test through the
// TIP, round-trips it through the XML serializer, opens it in the editor control (under Xvfb),
// saves and loads a result and shows it in the result view, and runs the test through the adapter.
//   mono VsiHostExample.exe [work-folder]
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using DevExpress.XtraTreeList.Nodes;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Execution;
using TestComplete.VSI.Tests;

/// <summary>
/// Runs five steps against one work folder in the order Main calls them. Each step makes its own
/// test with MakeTest and prints what came back, so a reader can compare what was put in with what
/// was saved, loaded or shown.
/// </summary>
public static class VsiHostExample
{
    /// <summary>A test of a project suite with a tree of three tests, the last one disabled.</summary>
    internal static TestCompleteTest MakeTest(string projectFile)
    {
        // The project file is assigned while Loading is true, and Loading is turned off before the
        // configuration is filled. Any difference the TestCompleteTest setter makes in loading
        // mode is defined in that class.
        var test = new TestCompleteTest { Loading = true };
        test.TestCompleteProjectFile = projectFile;
        test.Loading = false;
        test.Configuration.ConfigHash = "hash-1";
        var main = new TestsConfigurationItem { Name = "Main <suite>", Moniker = "main", Description = "All & everything", Enabled = true };
        main.AddTest(new TestsConfigurationItem { Name = "Login", Moniker = "login", Description = "Logs \"in\"", Enabled = true });
        main.AddTest(new TestsConfigurationItem { Name = "Checkout", Moniker = "checkout", Description = "Pays", Enabled = false });
        test.Configuration.AddTest(main);
        return test;
    }

    /// <summary>
    /// Recurses through the children with the item's indexer and TestsCount. For the tree built by
    /// MakeTest it gives "Main &lt;suite&gt; [x] (Login [x], Checkout [ ])". A childless item gets
    /// no brackets.
    /// </summary>
    internal static string Describe(TestsConfigurationItem item) =>
        item.Name + (item.Enabled ? " [x]" : " [ ]") + (item.TestsCount > 0 ? " (" + string.Join(", ", Enumerable.Range(0, item.TestsCount).Select(i => Describe(item[i]))) + ")" : "");

    /// <summary>
    /// Describes only the first top-level item, Configuration[0]. The configuration needs at least
    /// one item, which MakeTest always adds.
    /// </summary>
    internal static string Describe(TestCompleteTest test) =>
        test.Name + ": project " + test.TestCompleteProjectFile + ", run with " + test.ClientApp + ", hash " + test.Configuration.ConfigHash + ", tests " + Describe(test.Configuration[0]);

    /// <summary>
    /// Saves one test to Smoke.tc8test through the TIP, then loads the same file back.
    /// </summary>
    static void Tip(string folder)
    {
        string file = Path.Combine(folder, "Smoke.tc8test");
        var tip = new TestCompleteTip(null);
        tip.Save(new ITestElement[] { MakeTest(Path.Combine(folder, "Shop.pjs")) }, file, null);
        // Cast<object>() lets LINQ work on the enumerable that Load returns. Single() throws
        // unless exactly one test came back from the file.
        var loaded = (TestCompleteTest)tip.Load(file, new ProjectData(), null).Cast<object>().Single();
        Console.WriteLine("TIP loaded " + Describe(loaded) + ", storage " + loaded.Storage);
    }

    /// <summary>
    /// Writes a test to Serialized.xml, prints the raw XML, and reads it back twice: once as
    /// written, and once with an XML declaration prepended.
    /// </summary>
    static void Serializer(string folder)
    {
        string file = Path.Combine(folder, "Serialized.xml");
        TestCompleteTest test = MakeTest(Path.Combine(folder, "Shop.pjs"));
        // ClientApp is set here, so both the XML and the deserialized description show an executor
        // chosen by this code.
        test.ClientApp = TCClientApp.TestExecute;
        TestCompleteXMLSerializer.SerializeTest(test, file);
        Console.WriteLine("Serialized: " + File.ReadAllText(file));
        Console.WriteLine("Deserialized " + Describe(TestCompleteXMLSerializer.DeserializeTest(file)));
        // The file is rewritten to start with an XML declaration. This checks whether
        // DeserializeTest also reads a file that begins with one.
        File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" + File.ReadAllText(file));
        Console.WriteLine("With a declaration " + Describe(TestCompleteXMLSerializer.DeserializeTest(file)));
    }

    /// <summary>
    /// Names for state-image indexes 0, 1 and 2. An index outside that range, such as the -1 that
    /// GetStateImageEventArgs starts with when no handler sets one, makes the lookup in StateImages
    /// throw.
    /// </summary>
    static readonly string[] ImageNames = { "checked", "unchecked", "grayed" };

    internal static string StateImages(TestCompleteTestEditorControl editor)
    {
        // Controls.Find searches all descendants because of the true argument. Indexing [0] throws
        // if the editor has no control named testTreeList.
        var tree = (DevExpress.XtraTreeList.TreeList)editor.Controls.Find("testTreeList", true)[0];
        return string.Join(", ", tree.VisibleNodes().Select(n => n.GetValue(0) + " " + ImageNames[tree.GetStateImageIndex(n)]));
    }

    /// <summary>Delivers a mouse press or a key to the tree, as the window system does.</summary>
    internal static void Input(Control control, string method, EventArgs e) =>
        control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { e });

    /// <summary>
    /// Shows the editor on a real form so its controls get handles. It then drives the editor from
    /// the Shown handler and closes the form, which ends Application.Run.
    /// </summary>
    static void Editor(string folder)
    {
        string project = Path.Combine(folder, "Shop.pjs");
        // Writes the project file first, so the editor is handed a path to a file that exists.
        File.WriteAllText(project, "Shop = Smoke");
        TestCompleteTest test = MakeTest(project);
        var editor = new TestCompleteTestEditorControl(null) { Dock = DockStyle.Fill };
        var form = new Form { Text = "TestComplete 8 Test", Size = new Size(520, 520) };
        form.Controls.Add(editor);
        // The work runs in Shown, after the form and editor are visible. Closing the form at the
        // end is what lets Editor return.
        form.Shown += (s, e) =>
        {
            editor.Edit(test);
            var tree = (DevExpress.XtraTreeList.TreeList)editor.Controls.Find("testTreeList", true)[0];
            // Expanding goes through the tree's BeforeExpand handlers, which may refuse. If they
            // do, Checkout is not a visible row for the click below.
            tree.Nodes[0].Expanded = true;
            Console.WriteLine("Editor: project " + editor.Controls.Find("projectTextBox", true)[0].Text + ", TestComplete " + ((RadioButton)editor.Controls.Find("testCompleteRB", true)[0]).Checked
                + ", refresh enabled " + editor.Controls.Find("refreshProjectButton", true)[0].Enabled + ", images " + StateImages(editor));
            // The click lands at x = 2 × 18 + 4 = 40 and y = 40. Then y / RowHeight = 2 picks the
            // third visible row. If that row is Checkout under Main, at level 1, its state image
            // spans x 36 to 51, so the click hits the image.
            Input(tree, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2 * DevExpress.XtraTreeList.TreeList.Indent + 4, 2 * DevExpress.XtraTreeList.TreeList.RowHeight + 4, 0));
            Console.WriteLine("Clicked the state image of Checkout: " + StateImages(editor) + ", changed " + editor.IsDirty);
            tree.FocusedNode = tree.Nodes[0];
            Input(tree, "OnKeyDown", new KeyEventArgs(Keys.Space));
            Console.WriteLine("Space on Main: " + StateImages(editor));
            ((RadioButton)editor.Controls.Find("testExecuteRB", true)[0]).Checked = true;
            // Prints the test's ClientApp right after checking the TestExecute radio button, to
            // show whether the editor wrote the choice back into the test.
            Console.WriteLine("Executor: " + test.ClientApp);
            form.Close();
        };
        Application.Run(form);
    }

    static void Result(string folder)
    {
        string report = Path.Combine(folder, "report.mht");
        File.WriteAllText(report, "<html><body>2 passed</body></html>");
        // MakeTest gets the report path only because it needs some project path. The result's
        // ResultFileName points at the same report file.
        var result = new TestCompleteResult(Environment.MachineName, Guid.NewGuid(), MakeTest(report)) { ResultFileName = report, Outcome = TestOutcome.Passed };
        var document = new XmlDocument();
        XmlElement element = document.CreateElement("TestCompleteResult");
        result.Save(element, null);
        Console.WriteLine("Result saved: " + element.OuterXml);
        // The true argument lets Activator use a non-public parameterless constructor. The element
        // saved above is the only source of the loaded values.
        var loaded = (TestCompleteResult)Activator.CreateInstance(typeof(TestCompleteResult), true);
        loaded.Load(element, null);
        // Reading the file named by the loaded result throws if the file name did not survive the
        // save and load.
        Console.WriteLine("Result loaded: " + loaded.Outcome + ", report " + File.ReadAllText(loaded.ResultFileName));
        var view = new TestCompleteResultViewControl();
        view.LoadResult(loaded);
        Console.WriteLine("Result view loads " + view.Result.ResultFileName + ": " + File.ReadAllText(view.Result.ResultFileName));
    }

    /// <summary>
    /// One object acts as run context, test context and result sink. ResultSink returns this
    /// object, so results the adapter reports land in the Result field.
    /// </summary>
    internal class RunContext : IRunContext, ITestContext, ITestResultSink
    {
        public RunConfiguration RunConfig { get; } = new RunConfiguration();
        public RunContextVariables RunContextVariables { get; } = new RunContextVariables();
        public ITestResultSink ResultSink => this;
        public TestResultMessage Result;
        /// <summary>
        /// Keeps only the latest result; an earlier one is overwritten.
        /// </summary>
        public void AddResult(TestResultMessage result) => Result = result;
    }

    static void Adapter(string folder)
    {
        var adapter = new TestCompleteTestAdapter();
        var context = new RunContext();
        adapter.Initialize(context);
        adapter.Run(MakeTest(Path.Combine(folder, "Shop.pjs")), context);
        // If the adapter reported nothing, Result is null and reading Outcome throws. A message of
        // another type makes the cast throw instead.
        var result = (TestCompleteResult)context.Result;
        Console.WriteLine("Adapter run: " + result.Outcome + ", " + result.ErrorMessage);
    }

    public static void Main(string[] args)
    {
        // Without an argument, the folder is vsi-example under the temp path. CreateDirectory does
        // nothing if the folder already exists.
        string folder = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "vsi-example");
        Directory.CreateDirectory(folder);
        Tip(folder);
        Serializer(folder);
        Editor(folder);
        Result(folder);
        // Adapter runs last, after Editor has written Shop.pjs into the folder.
        Adapter(folder);
    }
}
