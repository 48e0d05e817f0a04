// Does the test tool's part for the hook (005 + 008) in a tested .NET program: implements the
// hook's callback interfaces as the host's side, and calls DomainHelper, MarshalHelper and
// WinFormsInvoke the way the host does, printing what comes back. A real WinForms form runs on
// the UI thread (under Xvfb).
//   mono HookHostExample.exe
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete8.Hook;

/// <summary>The host's side of the hook's callbacks; by reference across application domains.</summary>
public class HostCallbacks : MarshalByRefObject, ItcClrAppDomainEvents, ItcWinFormsInvoke
{
    /// <summary>
    /// Lines is locked in Print because DoCall may run on a worker thread.
    /// </summary>
    public readonly List<string> Lines = new List<string>();
    /// <summary>
    /// Set by Invoke before the form runs. Thread ids are never 0, so until then every DoCall
    /// reports "other".
    /// </summary>
    public int UiThread;

    public void Print(string line)
    {
        lock (Lines) Lines.Add(line);
        Console.WriteLine(line);
    }

    public void OnAssemblyLoad(string loadedAssemblyFullName) => Print("OnAssemblyLoad " + loadedAssemblyFullName);
    public void OnDomainUnload() => Print("OnDomainUnload");
    public void DoCall(long func, long data) => Print("DoCall(" + func + ", " + data + ") on the " + (Thread.CurrentThread.ManagedThreadId == UiThread ? "UI" : "other") + " thread");
}

/// <summary>A type of the tested program, for MarshalHelper.</summary>
public class Sample
{
    public int Count;
    public string Name { get; private set; } = "sample";
    [AccessibleMember("Captions")]
    public string Caption { get; set; }
    /// <summary>
    /// Returns -1 for null. Otherwise Cast&lt;int&gt; walks every element of the 2D array, so
    /// {{1,2},{3,4}} gives 10.
    /// </summary>
    public int Sum(int[,] values) => values == null ? -1 : values.Cast<int>().Sum();
}

public static class HookHostExample
{
    /// <summary>
    /// Runs inside the second domain through DoCallBack. It reads the host that Domain stored there
    /// under "host".
    /// </summary>
    static void InitializeInThisDomain() => new DomainHelper().Initialize(AppDomain.CurrentDomain, AppDomain.CurrentDomain.GetData("host"));

    public static void Domain(HostCallbacks host)
    {
        var helper = new DomainHelper();
        helper.Initialize(AppDomain.CurrentDomain, host);
        // Loads an assembly once while the helper is initialized and again at 427 after Dispose,
        // so the printed output shows both cases.
        Assembly.Load(System.IO.File.ReadAllBytes(typeof(AccessibleMemberAttribute).Assembly.Location));
        object a = new object(), b = new object();
        // Asks for a's cookie twice and b's once, so they can be compared.
        host.Print("Cookies: " + helper.GetObjectCookie(a) + ", " + helper.GetObjectCookie(b) + ", " + helper.GetObjectCookie(a));
        // The new domain uses this program's folder as its base, so it can load this assembly to
        // run InitializeInThisDomain.
        AppDomain second = AppDomain.CreateDomain("Second", null, new AppDomainSetup { ApplicationBase = System.IO.Path.GetDirectoryName(typeof(HookHostExample).Assembly.Location) });
        // HostCallbacks derives from MarshalByRefObject, so the second domain gets a proxy to this
        // same host.
        second.SetData("host", host);
        second.DoCallBack(InitializeInThisDomain);
        AppDomain.Unload(second);
        helper.Dispose();
        Assembly.Load(System.IO.File.ReadAllBytes(typeof(AccessibleMemberAttribute).Assembly.Location));
        host.Print("Disposed");
    }

    public static void Marshal(HostCallbacks host)
    {
        var marshal = new MarshalHelper();
        object sample = marshal.CreateInstance(typeof(Sample));
        // A 2 by 2 object array with lower bounds of 1, holding an int, an int, a string and a
        // long. Sum takes int[,], so this array reaches it only through CallMethod3's handling.
        // Converted, it would give 1 + 2 + 3 + 4 = 10.
        var values = Array.CreateInstance(typeof(object), new[] { 2, 2 }, new[] { 1, 1 });
        values.SetValue(1, 1, 1); values.SetValue(2, 1, 2); values.SetValue("3", 2, 1); values.SetValue(4L, 2, 2);
        MethodInfo sum = typeof(Sample).GetMethod("Sum");
        host.Print("Sum of a 1-based array: " + marshal.CallMethod3(sum, sample, new object[] { values }));
        host.Print("Sum of null: " + marshal.CallMethod3(sum, sample, new object[] { null }));
        // Slot 1 stands for the out parameter and is printed after the call.
        var parse = new object[] { "42", null };
        host.Print("int.TryParse: " + marshal.CallMethod3(typeof(int).GetMethod("TryParse", new[] { typeof(string), typeof(int).MakeByRefType() }), null, parse) + ", out " + parse[1]);
        FieldInfo count = typeof(Sample).GetField("Count");
        // The value is passed as the string "7" for an int field.
        marshal.SetField3(count, sample, "7");
        host.Print("Count: " + marshal.GetField3(count, sample));
        marshal.GetPropertyInfomation(typeof(Sample).GetProperty("Name"), typeof(Sample), out bool isPublic, out string name, out MethodInfo getter, out MethodInfo setter);
        host.Print("Property " + name + ": public " + isPublic + ", value " + ((ObjectWrapper3)marshal.CallMethod3(getter, sample, new object[0])).GetSource());
        marshal.GetMethodsDeclaredInType(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly, typeof(Sample), out MethodInfo[] methods);
        host.Print("Methods: " + string.Join(", ", methods.Select(m => m.Name).OrderBy(n => n)));
        // Caption carries AccessibleMember("Captions") and Name does not. The same group variable
        // is reused for both calls.
        host.Print("Caption accessible: " + marshal.IsPropertyMarkedAsAccessible(typeof(Sample).GetProperty("Caption"), out string group) + " (" + group + "), Name accessible: " + marshal.IsPropertyMarkedAsAccessible(typeof(Sample).GetProperty("Name"), out group));
    }

    /// <summary>Calls into the form's UI thread from the UI thread and from a worker, as the host does.</summary>
    public static void Invoke(HostCallbacks host)
    {
        var invoke = new WinFormsInvoke();
        var form = new Form { Text = "Hook host" };
        host.UiThread = Thread.CurrentThread.ManagedThreadId;
        // Shown fires on the UI thread, so the first SyncInvoke is a call from the UI thread
        // itself.
        form.Shown += (s, e) =>
        {
            invoke.SyncInvoke(form, host, 1, 10, 1000, out bool timeouted);
            host.Print("SyncInvoke from the UI thread: timed out " + timeouted);
            host.Print("FindType: " + invoke.FindType("System.Windows.Forms.Form") + ", " + invoke.FindType("Sample") + ", [" + invoke.FindType("NoSuchType") + "]");
            host.Print("IsValidObject: form " + invoke.IsValidObject(form) + ", new button " + invoke.IsValidObject(new Button()) + ", string " + invoke.IsValidObject("text"));
            new Thread(() =>
            {
                // The worker's calls must cross to the UI thread, which is free at this point.
                invoke.SyncInvoke(form, host, 2, 20, 5000, out bool late);
                host.Print("SyncInvoke from a worker: timed out " + late);
                // Queues a one-second sleep on the UI thread ahead of the next call, whose limit
                // of 200 is set below it.
                form.BeginInvoke(new Action(() => Thread.Sleep(1000)));
                invoke.SyncInvoke(form, host, 3, 30, 200, out late);
                host.Print("SyncInvoke while the UI thread is busy: timed out " + late);
                invoke.AsyncInvoke(form, host, 4, 40);
                // Closing the form ends Application.Run, and with it Main.
                form.BeginInvoke(new Action(form.Close));
            }).Start();
        };
        Application.Run(form);
    }

    public static void Main()
    {
        var host = new HostCallbacks();
        Domain(host);
        Marshal(host);
        // Invoke runs last because Application.Run blocks until the form closes.
        Invoke(host);
    }
}
