/*
 * Drives the AddName WinForms sample by clicking its buttons and inspecting the static
 * Connect.Tool state it changes. OpenForm sets the working directory and clears registered names
 * before showing a fresh form. Run from the sample's src folder, Button1 registers two names. Run
 * from the temp folder, it registers none. The other buttons post entries to the tool log.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FensaRex.TestComplete;
using Xunit;

public class AddNameTests
{
    static readonly string Root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(AddNameTests).Assembly.Location), "..", "..", "..", ".."));

    static AddName.Form1 OpenForm(string workingDirectory)
    {
        // The current directory is process-wide and decides whether Button1 finds the suite.
        Directory.SetCurrentDirectory(workingDirectory);
        // Names is shared static state, so it is cleared to keep earlier tests from leaking into
        // this one.
        Connect.Tool.Manager.Names.Clear();
        var form = new AddName.Form1();
        form.Show();
        return form;
    }

    /// <summary>
    /// Searches nested controls too. Indexing [0] throws if no control has that name.
    /// </summary>
    static void Click(Form form, string button) => ((Button)form.Controls.Find(button, true)[0]).PerformClick();

    [Fact]
    public void OpeningTheSuiteRegistersBothNames()
    {
        var form = OpenForm(Path.Combine(Root, "012_AddName", "src"));
        // The count is read before the click, to show that Button1 causes exactly one refresh.
        int refreshes = Connect.Tool.Sys.Refreshes;
        Click(form, "Button1");
        Assert.True(Connect.Tool.Visible);
        Assert.Equal(refreshes + 1, Connect.Tool.Sys.Refreshes);
        // Key tells the two names apart: false for LocalObjectVar and true for GlobalObjectVar.
        Assert.False(Connect.Tool.Manager.Names["LocalObjectVar"].Key);
        Assert.IsType<AddName.TMyClass1>(Connect.Tool.Manager.Names["LocalObjectVar"].Value);
        Assert.True(Connect.Tool.Manager.Names["GlobalObjectVar"].Key);
        Assert.IsType<AddName.TMyClass2>(Connect.Tool.Manager.Names["GlobalObjectVar"].Value);
        Assert.True(form.Controls.Find("Button5", true)[0].Enabled);
        form.Close();
    }

    [Fact]
    public void MissingSuiteAddsNoNameAndEnablesTheButtons()
    {
        var form = OpenForm(Path.GetTempPath());
        Click(form, "Button1");
        Assert.Empty(Connect.Tool.Manager.Names);
        Assert.True(form.Controls.Find("Button2", true)[0].Enabled);
        form.Close();
    }

    [Fact]
    public void MethodButtonsPostToTheLog()
    {
        var form = OpenForm(Path.GetTempPath());
        form.Controls.Find("TextBox2", true)[0].Text = "typed";
        foreach (string button in new[] { "Button2", "Button3", "Button4", "Button5" })
            Click(form, button);
        // Takes the last four log entries as "Kind: Text", one per clicked button in click order.
        var last = Connect.Tool.Log.Root.Children.Skip(Connect.Tool.Log.Root.Children.Count - 4).Select(e => e.Kind + ": " + e.Text);
        // Button2 to Button5 map in order to Method1_1, Method1_2 with its default argument,
        // Method2_2 with TextBox2's text, and Method2_1.
        Assert.Equal(new[] { "Error: Method1_1 is called.", "Message: Method1_2 is called: Default Parameter of Method1_2",
            "Message: Method2_2 is called: typed", "Error: Method2_1 is called." }, last);
        form.Close();
    }

    [Fact]
    public void ClosingRemovesTheNamesOnlyWhileTheTestToolRuns()
    {
        var form = OpenForm(Path.Combine(Root, "012_AddName", "src"));
        Click(form, "Button1");
        form.Close();
        // With no tool process running, closing the form leaves both names registered.
        Assert.Equal(2, Connect.Tool.Manager.Names.Count);

        form = OpenForm(Path.Combine(Root, "012_AddName", "src"));
        Click(form, "Button1");
        using (var tool = Process.Start(Path.Combine(Root, "out", "TestTool", "bin", "TestComplete")))
        {
            // The form is closed while the launched tool process is still alive, and only then is
            // the process killed.
            form.Close();
            tool.Kill();
        }
        Assert.Empty(Connect.Tool.Manager.Names);
    }
}
