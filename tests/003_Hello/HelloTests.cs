/*
 * Runs the Paint drawing script against a stubbed script host and checks the actions and log it
 * records. Run puts the tested-application map and OS name into environment variables, resets
 * ScriptHost and then calls the script. The tests read ScriptHost.Actions and ScriptHost.Log
 * afterwards, so each check sees only that run. Matching and Typed turn those recorded actions
 * into short expected strings for comparison.
 */
using System;
using System.Linq;
using FensaRex.TestComplete;
using Xunit;

public class HelloTests
{
    static void Run(string testedApps, string osName)
    {
        // Both variables are set before Reset and the script call, so the script reads this test's
        // values and not the previous test's.
        Environment.SetEnvironmentVariable("TC_TESTED_APPS", testedApps);
        Environment.SetEnvironmentVariable("TC_OS_NAME", osName);
        ScriptHost.Reset();
        Hello.TestClass.Test();
    }

    /// <summary>
    /// Each action is cut at the last occurrence of part. For example, an action ending in
    /// Window("Edit").Keys("T") becomes Window("Edit").Keys("T") for part Window("Edit").Keys,
    /// whatever prefix came before it.
    /// </summary>
    static string[] Matching(string part) => ScriptHost.Actions.Where(a => a.Contains(part)).Select(a => a.Substring(a.LastIndexOf(part))).ToArray();

    /// <summary>
    /// Builds nine expected Keys actions, one per character of " TESTTEST": first the space, then
    /// each letter in order.
    /// </summary>
    static string[] Typed(string window) => " TESTTEST".Select(c => window + ".Keys(\"" + c + "\")").ToArray();

    [Fact]
    public void MenuFlowDrawsTestInFourColoursOverAShadow()
    {
        Run("Paint_NT=mspaint", "WinXP");
        Assert.Contains("Sys.Process(\"mspaint\").Window(\"MSPaintApp\", \"*\", 1).MainMenu.Click(\"File|New\")", ScriptHost.Actions);
        // Order matters: the six wText assignments on the fourth Edit box must appear in exactly
        // this sequence.
        Assert.Equal(new[] { "(\"Edit\", \"\", 4).wText = 0", "(\"Edit\", \"\", 4).wText = 100", "(\"Edit\", \"\", 4).wText = 255", "(\"Edit\", \"\", 4).wText = 0", "(\"Edit\", \"\", 4).wText = 0", "(\"Edit\", \"\", 4).wText = 255" }, Matching("(\"Edit\", \"\", 4)"));
        Assert.Equal(Typed("Window(\"Edit\")"), Matching("Window(\"Edit\").Keys"));
        // The first five drags include four at a 2-pixel offset (152, 152 stepping x by 100), and
        // the last four repeat them at the unshifted positions.
        Assert.Equal(new[] { "Drag(150, 150, 100, 100)", "Drag(152, 152, 100, 100)", "Drag(252, 152, 100, 100)", "Drag(352, 152, 100, 100)", "Drag(452, 152, 100, 100)", "Drag(150, 150, 100, 100)", "Drag(250, 150, 100, 100)", "Drag(350, 150, 100, 100)", "Drag(450, 150, 100, 100)" }, Matching("Drag("));
        Assert.Single(Matching("ClickItem(\"Arial\")"));
        // Skip keeps only the final two actions: closing the process and then a Sys.Keys("n").
        Assert.Equal(new[] { "Sys.Process(\"mspaint\").Close()", "Sys.Keys(\"n\")" }, ScriptHost.Actions.Skip(ScriptHost.Actions.Count - 2));
        Assert.Empty(ScriptHost.Log);
    }

    [Fact]
    public void RibbonFlowOnWin7()
    {
        Run("Paint_NT=mspaint", "Win7");
        Assert.Contains("PropertyPage(\"Home\").ToolBar(\"Colors\").Button(\"Edit colors\").ClickButton()", Matching("PropertyPage(\"Home\").ToolBar(\"Colors\")"));
        // The Matching results still start with Window("AfxWnd42u")., and cutting after the first
        // ")." leaves the Window("RICHEDIT50W").Keys part that Typed produces.
        Assert.Equal(Typed("Window(\"RICHEDIT50W\")"), Matching("Window(\"AfxWnd42u\").Window(\"RICHEDIT50W\").Keys").Select(a => a.Substring(a.IndexOf(").") + 2)));
        Assert.Equal("Window(\"Afx:*:8\").Click(435, 150)", Matching("Window(\"Afx:*:8\").Click").Last());
        Assert.Equal(new[] { "(\"#32770\", \"Image Properties\").Window(\"Edit\", \"\", 1).wText = 800", "(\"#32770\", \"Image Properties\").Window(\"Edit\", \"\", 2).wText = 600" }, Matching("(\"#32770\", \"Image Properties\").Window(\"Edit\""));
        Assert.Equal("Sys.Keys(\"n\")", ScriptHost.Actions.Last());
    }

    [Fact]
    public void WithoutTheTestedApplicationTheErrorIsLogged()
    {
        // With an empty application map, the only recorded action is the attempt to run the tested
        // app, and the failure appears as one Log error.
        Run("", "WinXP");
        Assert.Equal(new[] { "TestedApps.Paint_NT.Run()" }, ScriptHost.Actions);
        Assert.Equal(new[] { "Error: The \"MSPaint\" process was not found. | Make sure the path was specified correctly in the list of tested applications." }, ScriptHost.Log);
    }
}
