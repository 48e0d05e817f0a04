// Stand-in for the test tool as seen by connected programs (the test tool is a host program, not
// rebuilt). Connect hands out its objects; they keep a real test log (entries, folders, nodes,
// counters, pictures; each entry is printed when posted), the names a program registers and the
// project suite a run opened. Callers reach the objects late-bound, so member names match without
// regard to case.
// Settings: TC_PLUGINS (';'-separated plug-in names that count as installed), TC_LOG (the log file
// written when a test stops; pictures are saved beside it; default <temp>/tc-log/log.txt).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace FensaRex.TestComplete
{
    public class Connect
    {
        public static readonly TestToolApp Tool = new TestToolApp();

        public static object TC() => Tool;
        public static object Sys() => Tool.Sys;
        public static object Log() => Tool.Log;
        public static object Manager() => Tool.Manager;
        public static object Runner() => Tool.Runner;
        public static object BuiltIn() => Tool.BuiltIn;
        public static object Utilities() => Tool.Utilities;
        public static object TestedApps() => Tool.TestedApps;

        public static void RunTest(string test, string project, string suitePath) => Tool.Runner.RunTest(test, project, suitePath);
        public static void StopTest() => Tool.Runner.Stop();
    }

    public class TestToolApp
    {
        /// <summary>
        /// Only stored here, so setting it shows or hides nothing, whereas the test tool shows or
        /// hides its main window when this is set.
        /// </summary>
        public bool Visible { get; set; }
        public readonly LogObject Log = new LogObject();
        public readonly SysObject Sys = new SysObject();
        public readonly NameManager Manager = new NameManager();
        public readonly RunnerObject Runner;
        public readonly BuiltInObject BuiltIn = new BuiltInObject();
        public readonly UtilitiesObject Utilities = new UtilitiesObject();
        public readonly TestedAppsObject TestedApps = new TestedAppsObject();
        public readonly IntegrationObject Integration;

        public TestToolApp()
        {
            Runner = new RunnerObject(this);
            Integration = new IntegrationObject(this);
        }

        /// <summary>Project name to test names of the suite that is open.</summary>
        public Dictionary<string, List<string>> Suite { get; private set; }

        /// <summary>Reads a project suite: one line a project, "Project = Test, Test"; '#' starts a comment.</summary>
        public static Dictionary<string, List<string>> ReadSuite(string path)
        {
            var suite = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
            foreach (string raw in File.ReadAllLines(LocalPath(path)))
            {
                string line = raw.Split('#')[0];
                int eq = line.IndexOf('=');
                if (eq > 0)
                    suite[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Split(',').Select(t => t.Trim()).Where(t => t.Length > 0).ToList();
            }
            return suite;
        }

        public static string LocalPath(string path) => path.Replace('\\', Path.DirectorySeparatorChar);

        public bool OpenSuite(string path)
        {
            Suite = ReadSuite(path);
            return true;
        }
    }

    public class IntegrationObject
    {
        readonly TestToolApp tool;
        public IntegrationObject(TestToolApp tool) { this.tool = tool; }
        public string ProjectSuitePath { get; private set; }

        public bool OpenProjectSuite(string path)
        {
            if (!File.Exists(TestToolApp.LocalPath(path))) return false;
            ProjectSuitePath = path;
            return tool.OpenSuite(path);
        }
    }

    public class RunnerObject
    {
        readonly TestToolApp tool;
        public RunnerObject(TestToolApp tool) { this.tool = tool; }
        public bool Running { get; private set; }
        public string Test { get; private set; }

        /// <summary>
        /// Only checks that the suite file, the project and the test exist, matching test names
        /// without regard to case, then records the test as running. No test code is executed here,
        /// unlike the test tool, which runs the named test.
        /// </summary>
        public void RunTest(string test, string project, string suitePath)
        {
            if (!File.Exists(TestToolApp.LocalPath(suitePath)))
                throw new FileNotFoundException("Unable to open the project suite \"" + suitePath + "\".");
            tool.OpenSuite(suitePath);
            if (!tool.Suite.TryGetValue(project, out List<string> tests))
                throw new ArgumentException("The project \"" + project + "\" is not in the project suite.");
            if (!tests.Contains(test, StringComparer.OrdinalIgnoreCase))
                throw new ArgumentException("The test \"" + test + "\" is not in the project \"" + project + "\".");
            Test = project + "\\" + test;
            Running = true;
        }

        /// <summary>Stops the run and writes the log to standard output and to the log file.</summary>
        public void Stop()
        {
            // Stopping only clears the flag and writes the log to the console and to the file
            // named by FilePath, since nothing is executing. In the test tool, Stop halts the test
            // that is running.
            Running = false;
            string text = "Test log" + (Test != null ? " of " + Test : "") + Environment.NewLine + tool.Log.Render();
            Console.Write(text);
            File.WriteAllText(tool.Log.FilePath, text);
        }
    }

    public class LogAttributes
    {
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public int FontColor { get; set; } = -1;
        public int BackColor { get; set; } = -1;

        public LogAttributes Copy() => (LogAttributes)MemberwiseClone();

        public override string ToString()
        {
            var parts = new List<string>();
            if (Bold) parts.Add("Bold");
            if (Italic) parts.Add("Italic");
            if (FontColor >= 0) parts.Add("FontColor=#" + FontColor.ToString("X6"));
            if (BackColor >= 0) parts.Add("BackColor=#" + BackColor.ToString("X6"));
            return string.Join(", ", parts);
        }
    }

    public class LogEntry
    {
        public string Kind, Text, Extended, PictureFile;
        public int Priority = 300;
        public LogAttributes Attributes;
        public readonly List<LogEntry> Children = new List<LogEntry>();
    }

    public class LogObject
    {
        public readonly LogEntry Root = new LogEntry { Kind = "Log" };
        readonly List<LogEntry> folders = new List<LogEntry>();
        readonly Stack<LogEntry> current = new Stack<LogEntry>();

        public string FilePath
        {
            get
            {
                string path = Environment.GetEnvironmentVariable("TC_LOG");
                path = string.IsNullOrEmpty(path) ? Path.Combine(Path.GetTempPath(), "tc-log", "log.txt") : path;
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
                return path;
            }
        }

        LogEntry Current => current.Count > 0 ? current.Peek() : Root;

        IEnumerable<LogEntry> All(LogEntry e) => e.Children.Concat(e.Children.SelectMany(All));
        int Count(string kind) => All(Root).Count(e => e.Kind == kind);

        public int ErrCount => Count("Error");
        public int WrnCount => Count("Warning");
        public int EvnCount => Count("Event");
        public int ImgCount => Count("Picture");
        public int MsgCount => Count("Message");

        public object Message(object str, object strEx = null, object priority = null, object attr = null, object picture = null, object folder = null) => Post("Message", str, strEx, priority, attr, picture, folder);
        public object Warning(object str, object strEx = null, object priority = null, object attr = null, object picture = null, object folder = null) => Post("Warning", str, strEx, priority, attr, picture, folder);
        public object Error(object str, object strEx = null, object priority = null, object attr = null, object picture = null, object folder = null) => Post("Error", str, strEx, priority, attr, picture, folder);
        public object Event(object str, object strEx = null, object priority = null, object attr = null, object picture = null, object folder = null) => Post("Event", str, strEx, priority, attr, picture, folder);

        /// <summary>
        /// Only a System.Drawing.Image is saved here, and any other value leaves the entry without
        /// a picture file. The test tool also accepts other picture sources, such as onscreen
        /// objects and image file names.
        /// </summary>
        public object Picture(object picture, object str = null, object strEx = null, object priority = null, object attr = null, object folder = null)
        {
            LogEntry entry = Post("Picture", str, strEx, priority, attr, null, folder);
            entry.PictureFile = Save(picture);
            return entry;
        }

        /// <summary>
        /// The arguments after the priority are (attributes, picture, folder), or, in the old
        /// format where no attributes object is given, (style, font colour, back colour).
        /// </summary>
        LogEntry Post(string kind, object str, object strEx, object priority, object attr, object p5, object p6)
        {
            var entry = new LogEntry { Kind = kind, Text = Convert.ToString(str), Extended = Convert.ToString(strEx) };
            if (priority != null) entry.Priority = Convert.ToInt32(priority);
            LogEntry parent = Current;
            if (attr is LogAttributes a)
            {
                entry.Attributes = a.Copy();
                if (p5 is Image) entry.PictureFile = Save(p5);
                if (p6 != null) parent = Folder(p6);
            }
            else if (p5 != null || p6 != null)
                entry.Attributes = new LogAttributes { FontColor = p5 == null ? -1 : Convert.ToInt32(p5), BackColor = p6 == null ? -1 : Convert.ToInt32(p6) };
            parent.Children.Add(entry);
            Console.WriteLine("[" + kind + "] " + entry.Text + (string.IsNullOrEmpty(entry.Extended) ? "" : " | " + entry.Extended));
            return entry;
        }

        string Save(object picture)
        {
            if (!(picture is Image image)) return null;
            string file = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(FilePath)), "picture" + (All(Root).Count(e => e.PictureFile != null) + 1) + ".png");
            image.Save(file, System.Drawing.Imaging.ImageFormat.Png);
            return file;
        }

        LogEntry Folder(object id)
        {
            int index = Convert.ToInt32(id);
            return index >= 0 && index < folders.Count ? folders[index] : Current;
        }

        public LogAttributes CreateNewAttributes() => new LogAttributes();

        public int CreateFolder(object str, object strEx = null, object priority = null, object attr = null, object parent = null)
        {
            var folder = new LogEntry { Kind = "Folder", Text = Convert.ToString(str), Extended = Convert.ToString(strEx), Attributes = (attr as LogAttributes)?.Copy() };
            if (priority != null) folder.Priority = Convert.ToInt32(priority);
            (parent == null ? Current : Folder(parent)).Children.Add(folder);
            folders.Add(folder);
            return folders.Count - 1;
        }

        public void PushLogFolder(object id) => current.Push(Folder(id));
        public void PopLogFolder() { if (current.Count > 0) current.Pop(); }

        public void CreateNode(object str, object strEx = null, object priority = null, object attr = null) =>
            current.Push(folders[CreateFolder(str, strEx, priority, attr as LogAttributes)]);

        public void CloseNode() => PopLogFolder();

        public string Render()
        {
            var text = new StringBuilder();
            Render(Root, 0, text);
            text.AppendLine(string.Format("Errors: {0}, Warnings: {1}, Events: {2}, Pictures: {3}, Messages: {4}", ErrCount, WrnCount, EvnCount, ImgCount, MsgCount));
            return text.ToString();
        }

        void Render(LogEntry parent, int depth, StringBuilder text)
        {
            foreach (LogEntry e in parent.Children)
            {
                text.Append(new string(' ', depth * 2)).Append('[').Append(e.Kind).Append("] ").Append(e.Text);
                if (!string.IsNullOrEmpty(e.Extended)) text.Append(" | ").Append(e.Extended);
                text.Append(" (priority ").Append(e.Priority).Append(')');
                if (e.Attributes != null && e.Attributes.ToString().Length > 0) text.Append(" {").Append(e.Attributes).Append('}');
                if (e.PictureFile != null) text.Append(" <").Append(Path.GetFileName(e.PictureFile)).Append('>');
                text.AppendLine();
                Render(e, depth + 1, text);
            }
        }
    }

    public class SysObject
    {
        public readonly DesktopObject Desktop = new DesktopObject();
        public int Refreshes { get; private set; }
        /// <summary>
        /// Refresh only counts calls here, whereas the test tool rereads its tree of processes and
        /// windows.
        /// </summary>
        public void Refresh() => Refreshes++;
    }

    public class DesktopObject
    {
        /// <summary>An image of the screen region: a screen grab, or a blank image where none can be had.</summary>
        public Image Picture(int x = 0, int y = 0, int width = -1, int height = -1)
        {
            // The result is a System.Drawing Bitmap rather than the test tool's own picture
            // object, so only the members of Image are available on it.
            Rectangle screen = Screen.PrimaryScreen.Bounds;
            var image = new Bitmap(width < 0 ? screen.Width : width, height < 0 ? screen.Height : height);
            try
            {
                using (Graphics g = Graphics.FromImage(image))
                    g.CopyFromScreen(x, y, 0, 0, image.Size);
            }
            catch (Exception) { }
            return image;
        }

        public Image PictureUnderMouse(int width, int height)
        {
            Point mouse = Cursor.Position;
            return Picture(mouse.X - width / 2, mouse.Y - height / 2, width, height);
        }
    }

    public class NameManager
    {
        public readonly Dictionary<string, KeyValuePair<bool, object>> Names = new Dictionary<string, KeyValuePair<bool, object>>();

        public void AddName(string name, bool global, object obj)
        {
            Names[name] = new KeyValuePair<bool, object>(global, obj);
            Console.WriteLine("Name added: " + name + (global ? " (global)" : " (local)") + " = " + obj);
        }

        public void RemoveName(string name)
        {
            Names.Remove(name);
            Console.WriteLine("Name removed: " + name);
        }
    }

    public class BuiltInObject
    {
        public bool IsPluginInstalled(string name) =>
            (Environment.GetEnvironmentVariable("TC_PLUGINS") ?? "").Split(';').Any(p => p.Trim() == name);

        public Array CreateVariantArray(int low, int high) => Array.CreateInstance(typeof(object), new[] { high - low + 1 }, new[] { low });
    }

    public class UtilitiesObject
    {
        /// <summary>Replaces each %d or %s in turn with the next element of the array.</summary>
        public string Format(string format, Array args)
        {
            // Specifiers other than %d and %s, and any width or precision such as %5d, stay as
            // written, whereas the test tool's Format also handles others such as %f and %x.
            // Placeholders left over once the array runs out are also kept unchanged.
            var values = args.Cast<object>().GetEnumerator();
            return System.Text.RegularExpressions.Regex.Replace(format, "%[ds]", m => values.MoveNext() ? Convert.ToString(values.Current) : m.Value);
        }
    }

    public class TestedAppsObject
    {
        /// <summary>
        /// Any name yields an app here, and nothing is looked up among the apps registered in a
        /// project as the test tool does. Run hands the name itself to Process.Start, so it must
        /// name a file or command that can be started.
        /// </summary>
        public TestedApp Items(string name) => new TestedApp { Name = name };
    }

    public class TestedApp
    {
        public string Name;
        public System.Diagnostics.Process Run() => System.Diagnostics.Process.Start(Name);
    }
}
