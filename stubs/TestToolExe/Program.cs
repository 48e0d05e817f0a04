// Stand-in for the test tool's executables (TestComplete.exe and its copy TestExecute.exe; the test
// tool is a host program, not rebuilt). With "/Run ... "<suite>" [/el:"<log>"]" it reads the project suite, prints a
// line for each test it runs, writes those lines to the exported log when one is named, and exits
// 0 when every test passed, 1 when one failed (a test written "!Name" in the suite fails), 2 when
// the suite can't be read. "/register" writes the setup keys under which the build task of 006
// looks the executables up (their folder's parent as "Product Path").
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using FensaRex.TestComplete;

static class Program
{
    static int Main(string[] args)
    {
        // Started by a path written with backslashes, the program's base folder is not its own:
        // the test tool stand-in's library is looked up beside the program.
        AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
            System.Reflection.Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(typeof(Program).Assembly.Location), new System.Reflection.AssemblyName(e.Name).Name + ".dll"));
        return Run(args);
    }

    static int Run(string[] args)
    {
        string name = Path.GetFileNameWithoutExtension(typeof(Program).Assembly.Location);
        // A switch is "/name" or "/name:value"; the suite's path is the argument that is none.
        string suitePath = args.FirstOrDefault(a => !a.StartsWith("/") || a.Split(':')[0].IndexOfAny(new[] { '/', '\\' }, 1) > 0);
        string exportedLog = args.Where(a => a.StartsWith("/el:", StringComparison.OrdinalIgnoreCase)).Select(a => a.Substring(4).Trim('"')).FirstOrDefault();
        if (args.Length == 1 && args[0] == "/register")
        {
            string product = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetFullPath(typeof(Program).Assembly.Location)));
            foreach (string edition in new[] { "Test Complete", "Test Execute" })
                foreach (string node in new[] { "", @"Wow6432Node\" })
                    using (var key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\" + node + @"FensaRex\" + edition + @"\8.0\Setup"))
                        key.SetValue("Product Path", product);
            return 0;
        }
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
