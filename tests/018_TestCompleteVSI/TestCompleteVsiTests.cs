/*
 * Drives the test-integration types end to end through the VsiHostExample helpers. TestCompleteTip
 * saves one test to a file and loads it back. TestCompleteXMLSerializer round-trips a test tree
 * whose names need XML escaping. The editor control is hosted on a shown form and driven by
 * simulated mouse and key input. A result carries its report file's bytes through Save and Load
 * into the result view, and the adapter's run must turn a connector error into a failed result.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Microsoft.VisualStudio.TestTools.Common;
using TestComplete.VSI.Tests;
using Xunit;

public class TestCompleteVsiTests
{
    /// <summary>
    /// xUnit creates a new instance for each test, so each test gets its own folder, created by the
    /// constructor below.
    /// </summary>
    readonly string folder = Path.Combine(Path.GetTempPath(), "vsi-" + Guid.NewGuid().ToString("N"));

    public TestCompleteVsiTests() => Directory.CreateDirectory(folder);

    [Fact]
    public void TipSavesAndLoadsATest()
    {
        string file = Path.Combine(folder, "Smoke.tc8test");
        var tip = new TestCompleteTip(null);
        TestCompleteTest test = VsiHostExample.MakeTest(Path.Combine(folder, "Shop.pjs"));
        test.ClientApp = TCClientApp.TestExecute;
        tip.Save(new ITestElement[] { test }, file, null);
        // Load returns a collection; Single requires the file to hold exactly one test element.
        var loaded = (TestCompleteTest)tip.Load(file, new ProjectData(), null).Cast<object>().Single();
        // The expected text shows that the name comes from the file name without its extension,
        // the client app set above survives, and the check marks of all three tree items come
        // back.
        Assert.Equal("Smoke: project " + Path.Combine(folder, "Shop.pjs") + ", run with TestExecute, hash hash-1, tests Main <suite> [x] (Login [x], Checkout [ ])", VsiHostExample.Describe(loaded));
        // Storage holds the path the test was loaded from, and the Id is kept across the round
        // trip.
        Assert.Equal(file, loaded.Storage);
        Assert.Equal(test.Id.Id, loaded.Id.Id);
        Assert.Equal("checkout", loaded.Configuration.FindTestItemByMoniker("checkout").Moniker);
    }

    [Fact]
    public void SerializerRoundTripsATreeAlsoAfterAnXmlDeclaration()
    {
        string file = Path.Combine(folder, "Serialized.xml");
        // The project path contains an ampersand, and the tree's names contain angle brackets and
        // an ampersand, so the raw file must hold them escaped.
        TestCompleteXMLSerializer.SerializeTest(VsiHostExample.MakeTest("a&b.pjs"), file);
        Assert.Contains("name=\"Main &lt;suite&gt;\" description=\"All &amp; everything\"", File.ReadAllText(file));
        string expected = "TestComplete 4.0. Test: project a&b.pjs, run with TestComplete, hash hash-1, tests Main <suite> [x] (Login [x], Checkout [ ])";
        Assert.Equal(expected, VsiHostExample.Describe(TestCompleteXMLSerializer.DeserializeTest(file)));
        // Prepending an XML declaration checks that reading still finds the test when the root
        // element is not the first thing in the file.
        File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" + File.ReadAllText(file));
        Assert.Equal(expected, VsiHostExample.Describe(TestCompleteXMLSerializer.DeserializeTest(file)));
        // Text that is not XML yields a test with an empty tree rather than an exception.
        File.WriteAllText(file, "not xml");
        Assert.Equal(0, TestCompleteXMLSerializer.DeserializeTest(file).Configuration.TestsCount);
    }

    [Fact]
    public void EditorShowsTheTestAndSwitchesStates()
    {
        string project = Path.Combine(folder, "Shop.pjs");
        File.WriteAllText(project, "Shop = Smoke");
        TestCompleteTest test = VsiHostExample.MakeTest(project);
        var editor = new TestCompleteTestEditorControl(null);
        var form = new Form();
        form.Controls.Add(editor);
        // The editor sits on a shown form before Edit, so its tree list exists and is laid out
        // before input is simulated on it.
        form.Show();
        editor.Edit(test);
        var tree = (DevExpress.XtraTreeList.TreeList)editor.Controls.Find("testTreeList", true)[0];
        // Expanding the root shows its two children, so the second child can be focused below.
        tree.Nodes[0].Expanded = true;
        Assert.Equal(project, editor.Controls.Find("projectTextBox", true)[0].Text);
        Assert.True(((RadioButton)editor.Controls.Find("testCompleteRB", true)[0]).Checked);
        // The root shows grayed because its children are mixed, one checked and one not.
        Assert.Equal("Main <suite> grayed, Login checked, Checkout unchecked", VsiHostExample.StateImages(editor));
        // A left click at Indent + 4 on the first row hits the root's check mark; clearing the
        // grayed root also clears both children and marks the editor dirty.
        VsiHostExample.Input(tree, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, DevExpress.XtraTreeList.TreeList.Indent + 4, 4, 0));
        Assert.Equal("Main <suite> unchecked, Login unchecked, Checkout unchecked", VsiHostExample.StateImages(editor));
        Assert.True(editor.IsDirty);
        // Space on the focused second child toggles only that child; the root stays unchecked
        // although one child is now checked.
        tree.FocusedNode = tree.Nodes[0].Nodes[1];
        VsiHostExample.Input(tree, "OnKeyDown", new KeyEventArgs(Keys.Space));
        Assert.Equal("Main <suite> unchecked, Login unchecked, Checkout checked", VsiHostExample.StateImages(editor));
        // With no focused node, Space changes nothing.
        tree.FocusedNode = null;
        VsiHostExample.Input(tree, "OnKeyDown", new KeyEventArgs(Keys.Space));
        Assert.Equal("Main <suite> unchecked, Login unchecked, Checkout checked", VsiHostExample.StateImages(editor));
        ((RadioButton)editor.Controls.Find("testExecuteRB", true)[0]).Checked = true;
        // Checking the other radio button writes the client app straight into the edited test.
        Assert.Equal(TCClientApp.TestExecute, test.ClientApp);
        form.Close();
    }

    [Fact]
    public void ResultCarriesTheReportAndTheViewLoadsIt()
    {
        string report = Path.Combine(folder, "report.mht");
        File.WriteAllText(report, "<html>2 passed</html>");
        // The report path also serves as the test's project path; ResultFileName and Outcome are
        // set before saving.
        var result = new TestCompleteResult("pc", Guid.NewGuid(), VsiHostExample.MakeTest(report)) { ResultFileName = report, Outcome = TestOutcome.Failed };
        XmlElement element = new XmlDocument().CreateElement("TestCompleteResult");
        // Save stores the report file's bytes as Base64 in a Data attribute on the element's first
        // child.
        result.Save(element, null);
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(report)), element.FirstChild.Attributes["Data"].Value);
        // Passing true lets Activator use a non-public parameterless constructor; Load then fills
        // the empty result.
        var loaded = (TestCompleteResult)Activator.CreateInstance(typeof(TestCompleteResult), true);
        loaded.Load(element, null);
        Assert.Equal(TestOutcome.Failed, loaded.Outcome);
        // Only the extension is compared, so after Load the result may point to a different file
        // than the one saved.
        Assert.Equal(".mht", Path.GetExtension(loaded.ResultFileName));
        var view = new TestCompleteResultViewControl();
        view.LoadResult(loaded);
        // The view's file holds the original report text, so the Base64 data was written back out
        // as a file.
        Assert.Equal("<html>2 passed</html>", File.ReadAllText(view.Result.ResultFileName));
        Assert.Throws<ArgumentNullException>(() => view.LoadResult(null));
    }

    [Fact]
    public void AdapterRunReportsTheConnectorsErrorAsFailed()
    {
        var context = new VsiHostExample.RunContext();
        var adapter = new TestCompleteTestAdapter();
        adapter.Initialize(context);
        // The adapter is expected to report the connector's error as a failed result rather than
        // throw it.
        adapter.Run(VsiHostExample.MakeTest(Path.Combine(folder, "Shop.pjs")), context);
        var result = (TestCompleteResult)context.Result;
        Assert.Equal(TestOutcome.Failed, result.Outcome);
        Assert.False(string.IsNullOrEmpty(result.ErrorMessage));
        // The same message appears in StdErr, and both times are set with the end no earlier than
        // the start.
        Assert.Equal(result.ErrorMessage, result.StdErr);
        Assert.True(result.EndTime >= result.StartTime);
    }
}
