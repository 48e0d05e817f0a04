// Stand-in for the test tool's executables (TestComplete.exe and its copy TestExecute.exe; the test
// tool is a host program, not rebuilt). With "/Run ... "<suite>" [/el:"<log>"]" it reads the project suite, prints a
// line for each test it runs, writes those lines to the exported log when one is named, and exits
// 0 when every test passed, 1 when one failed (a test written "!Name" in the suite fails), 2 when
// the suite can't be read.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using FensaRex.TestComplete;

static class Program
{
    static int Main(string[] args)
    {
        string name = Path.GetFileNameWithoutExtension(typeof(Program).Assembly.Location);
        string suitePath = args.FirstOrDefault(a => !a.StartsWith("/"));
        string exportedLog = args.Where(a => a.StartsWith("/el:", StringComparison.OrdinalIgnoreCase)).Select(a => a.Substring(4).Trim('"')).FirstOrDefault();
        var lines = new List<string> { name + " " + string.Join(" ", args) };
        int result = 0;
        try
        {
            foreach (var project in TestToolApp.ReadSuite(suitePath))
                foreach (string test in project.Value)
                {
                    bool failed = test.StartsWith("!");
                    lines.Add(project.Key + "\\" + test.TrimStart('!') + (failed ? ": failed" : ": passed"));
                    if (failed) result = 1;
                }
        }
        catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException)
        {
            lines.Add("Unable to open the project suite: " + e.Message);
            result = 2;
        }
        lines.Add(result == 0 ? "Run passed." : "Run failed.");
        lines.ForEach(Console.WriteLine);
        if (exportedLog != null && Path.IsPathRooted(exportedLog))
            File.WriteAllLines(exportedLog, lines);
        return result;
    }
}
