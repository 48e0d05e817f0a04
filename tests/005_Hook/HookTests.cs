/*
 * Checks the TestComplete hook helpers by running HookHostExample scenarios against a
 * HostCallbacks object that collects output lines. Each test compares the collected lines with the
 * exact expected text and order. One test calls MarshalHelper.GetPropertyInfomation directly on a
 * nested sample class.
 */
using System;
using System.Reflection;
using FensaRex.TestComplete8.Hook;
using Xunit;

public class HookTests
{
    [Fact]
    public void DomainHelperReportsLoadsKeepsCookiesAndReportsAnUnloadOnce()
    {
        var host = new HostCallbacks();
        HookHostExample.Domain(host);
        Assert.Equal("OnAssemblyLoad FensaRex.TestComplete.CustomControls, Version=0.0.0.0, Culture=neutral, PublicKeyToken=null", host.Lines[0]);
        Assert.Equal("Cookies: 0, 1, 0", host.Lines[1]);
        // The unload must be reported exactly once, even though the scenario keeps running after
        // it.
        Assert.Single(host.Lines, "OnDomainUnload");
        // The load after Dispose is not reported.
        Assert.Equal(new[] { "OnDomainUnload", "Disposed" }, host.Lines.GetRange(host.Lines.Count - 2, 2));
    }

    [Fact]
    public void MarshalHelperConvertsArgumentsAndDescribesMembers()
    {
        var host = new HostCallbacks();
        HookHostExample.Marshal(host);
        // The expected list covers, in order: argument conversion (a 1-based array and null), an
        // out parameter, member lookups and accessibility.
        Assert.Equal(new[] {
            "Sum of a 1-based array: 10",
            "Sum of null: -1",
            "int.TryParse: True, out 42",
            "Count: 7",
            "Property Name: public True, value sample",
            "Methods: get_Caption, get_Name, set_Caption, Sum",
            "Caption accessible: True (Captions), Name accessible: False" }, host.Lines);
    }

    [Fact]
    public void PrivateGetterWithPublicSetterIsNotPublic()
    {
        // The second out value is discarded. Only the public flag and the setter are checked.
        new MarshalHelper().GetPropertyInfomation(typeof(WriteOnlyish).GetProperty("Value"), typeof(WriteOnlyish), out bool isPublic, out _, out MethodInfo getter, out MethodInfo setter);
        Assert.False(isPublic);
        Assert.NotNull(setter);
    }

    /// <summary>
    /// A public setter with a private getter, used to show the property counts as not public.
    /// </summary>
    class WriteOnlyish { public int Value { private get; set; } }

    [Fact]
    public void WinFormsInvokeCallsOnTheUiThreadAndTimesOut()
    {
        var host = new HostCallbacks();
        HookHostExample.Invoke(host);
        // The expected list has no DoCall(3, 30) line, between the invoke that timed out and
        // DoCall(4, 40).
        Assert.Equal(new[] {
            "DoCall(1, 10) on the UI thread",
            "SyncInvoke from the UI thread: timed out False",
            "FindType: System.Windows.Forms.Form, Sample, []",
            "IsValidObject: form True, new button False, string True",
            "DoCall(2, 20) on the UI thread",
            "SyncInvoke from a worker: timed out False",
            "SyncInvoke while the UI thread is busy: timed out True",
            "DoCall(4, 40) on the UI thread" }, host.Lines);
    }
}
