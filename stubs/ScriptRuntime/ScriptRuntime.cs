// Stand-in for the test tool's script runtime (the test tool is a host program, not rebuilt): the
// late-bound script value `var`, the script base class `Connect`, and behind them a plain object
// model that records every action taken on a window path with its arguments, keeps the values a
// script sets and gives them back when read, and answers Exists / VisibleOnScreen / Enabled from
// whether the tested application was started. Member names match without regard to case.
// Settings: TC_OS_NAME (Sys.OSInfo.Name, default WinXP); TC_TESTED_APPS ("App=process;…", the
// process each tested application starts).
using System;
using System.Collections.Generic;
using System.Linq;
using FensaRex.TestComplete;

namespace FensaRex.TestComplete
{
    /// <summary>One object of the test tool's object model, named by its path.</summary>
    public class TestObject
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, TestObject> children = new Dictionary<string, TestObject>(StringComparer.OrdinalIgnoreCase);
        public readonly string Path;
        public readonly TestObject Parent;
        /// <summary>The process whose windows this object belongs to, or null.</summary>
        public string Process;
        bool isProcess;

        public TestObject(string path, TestObject parent, string process)
        {
            Path = path;
            Parent = parent;
            Process = process;
        }

        TestObject Child(string name)
        {
            if (!children.TryGetValue(name, out TestObject child))
                children[name] = child = new TestObject(Path + "." + name, this, Process);
            return child;
        }

        bool Running => Process != null && ScriptHost.Processes.Contains(Process);

        public object Get(string name)
        {
            switch (name.ToLowerInvariant())
            {
                case "exists":
                case "visibleonscreen":
                case "enabled":
                    return Running;
                case "parent":
                    return Parent;
            }
            return values.TryGetValue(name, out object value) ? value : Child(name);
        }

        public void Set(string name, object value)
        {
            values[name] = value;
            ScriptHost.Record(Path + "." + name + " = " + ScriptHost.Format(value));
        }

        public object Call(string name, object[] args)
        {
            string call = name + "(" + string.Join(", ", args.Select(ScriptHost.Format)) + ")";
            switch (name.ToLowerInvariant())
            {
                case "waitprocess":
                case "process":
                    return Child("Process(" + ScriptHost.Format(args[0]) + ")").WithProcess((string)args[0]);
                case "run":
                    ScriptHost.Record(Path + "." + call);
                    if (ScriptHost.TestedApps.TryGetValue(Path.Substring(Path.LastIndexOf('.') + 1), out string process))
                        ScriptHost.Processes.Add(process);
                    return null;
                case "close":
                    ScriptHost.Record(Path + "." + call);
                    if (isProcess) ScriptHost.Processes.Remove(Process);
                    return null;
                case "clickitem":
                    values["wText"] = args[0];
                    break;
                case "delay":
                    System.Threading.Thread.Sleep(Math.Min(Convert.ToInt32(args[0]), 50));
                    return null;
                case "error":
                case "warning":
                case "message":
                    ScriptHost.Log.Add(char.ToUpper(name[0]) + name.Substring(1).ToLowerInvariant() + ": " + string.Join(" | ", args));
                    return null;
            }
            if (name.StartsWith("Window", StringComparison.OrdinalIgnoreCase) || name.StartsWith("WaitWindow", StringComparison.OrdinalIgnoreCase)
                || new[] { "Pane", "Client", "PropertyPage", "ToolBar", "Button", "ComboBox", "Edit", "GridDropDownButton", "Grouping", "MenuItem" }.Contains(name, StringComparer.OrdinalIgnoreCase))
                return Child((name.StartsWith("Wait", StringComparison.OrdinalIgnoreCase) ? name.Substring(4) : name) + "(" + string.Join(", ", args.Take(name.StartsWith("Wait", StringComparison.OrdinalIgnoreCase) ? 3 : args.Length).Select(ScriptHost.Format)) + ")");
            ScriptHost.Record(Path + "." + call);
            return null;
        }

        TestObject WithProcess(string process)
        {
            Process = process;
            isProcess = true;
            return this;
        }

        /// <summary>Gives a property its value without recording an action.</summary>
        internal void Seed(string name, object value) => values[name] = value;
    }

    /// <summary>The state of a script run: the actions taken, the log, the running processes.</summary>
    public static class ScriptHost
    {
        public static readonly List<string> Actions = new List<string>();
        public static readonly List<string> Log = new List<string>();
        public static readonly HashSet<string> Processes = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        public static readonly Dictionary<string, string> TestedApps = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public static TestObject Sys, LogObject, TestedAppsObject, Runner, AqUtils;

        static ScriptHost() => Reset();

        /// <summary>Starts a new run: clears what was recorded and reads the settings again.</summary>
        public static void Reset()
        {
            Actions.Clear();
            Log.Clear();
            Processes.Clear();
            TestedApps.Clear();
            foreach (string app in (Environment.GetEnvironmentVariable("TC_TESTED_APPS") ?? "").Split(';').Where(a => a.Contains("=")))
                TestedApps[app.Split('=')[0].Trim()] = app.Split('=')[1].Trim();
            Sys = new TestObject("Sys", null, null);
            ((TestObject)Sys.Get("OSInfo")).Seed("Name", Environment.GetEnvironmentVariable("TC_OS_NAME") ?? "WinXP");
            LogObject = new TestObject("Log", null, null);
            TestedAppsObject = new TestObject("TestedApps", null, null);
            Runner = new TestObject("Runner", null, null);
            AqUtils = new TestObject("aqUtils", null, null);
        }

        public static void Record(string action) => Actions.Add(action);

        public static string Format(object value) => value is string s ? "\"" + s + "\"" : value is TestObject o ? o.Path : Convert.ToString(value);
    }
}

namespace FensaRex.script
{
    /// <summary>
    /// A late-bound script value: a plain value, an object of the test tool, or a member of an
    /// object, which is read as a property when its value is used and called by Invoke.
    /// </summary>
    public class var
    {
        readonly object value;
        readonly TestObject owner;
        readonly string member;

        public var(object value) { this.value = Unwrap(value); }

        static object Unwrap(object value) => value is FensaRex.script.var ? ((var)value).Value : value;
        var(TestObject owner, string member) { this.owner = owner; this.member = member; }

        public object Value => owner != null ? owner.Get(member) : value;

        TestObject Object => Value as TestObject ?? throw new InvalidOperationException("The value is not an object.");

        public var this[string name]
        {
            get => new var(Object, name);
            set => Object.Set(name, value?.Value);
        }

        public var Invoke(params object[] args)
        {
            if (owner == null) throw new InvalidOperationException("The value is not a method.");
            return new var(owner.Call(member, args.Select(Unwrap).ToArray()));
        }

        public static implicit operator var(string value) => new var(value);
        public static implicit operator var(bool value) => new var(value);
        public static implicit operator var(int value) => new var(value);
        public static implicit operator string(var value) => Convert.ToString(value?.Value);
        public static explicit operator bool(var value) => Convert.ToBoolean(value.Value);
        public static bool operator ==(var a, string b) => (string)a == b;
        public static bool operator !=(var a, string b) => (string)a != b;
        public override bool Equals(object obj) => Equals(Value, Unwrap(obj));
        public override int GetHashCode() => Value?.GetHashCode() ?? 0;
        public override string ToString() => ScriptHost.Format(Value);
    }

    /// <summary>The base class of test scripts: the test tool's objects.</summary>
    public class Connect
    {
        public static var Sys => new var(ScriptHost.Sys);
        public static var Log => new var(ScriptHost.LogObject);
        public static var TestedApps => new var(ScriptHost.TestedAppsObject);
        public static var Runner => new var(ScriptHost.Runner);
        public static var aqUtils => new var(ScriptHost.AqUtils);
    }
}
