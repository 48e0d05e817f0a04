/*
 * Checks, once for each assembly that carries its own copy of the event list, that one handler
 * registered for two events follows the provider from one control to the next. It also checks that
 * the FindType lookups resolve generic and Windows Forms type names or give null. Both the list
 * type and the helper are reached by reflection from a known provider type in the assembly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.RecordingHost;
using Xunit;

/// <summary>
/// The event list that the providers of 001, 002, 007, 015 and 021 derive from, one copy in each
/// assembly (named here by one provider of it).
/// </summary>
public class EventHandlersListTests
{
    /// <summary>
    /// Counts handler calls so a test can tell which control's events still reach the handler.
    /// </summary>
    public class Clicks
    {
        public int Count;
        public void OnClick(object sender, EventArgs e) => Count++;
    }

    public static readonly TheoryData<Type> OneProviderOfEachAssembly = new TheoryData<Type>
    {
        typeof(FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport.CheckEditRecordingProvider),
        typeof(FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport.CheckBoxAdvRecordingProvider),
        typeof(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.WPFTookitCalendarRecordingProvider),
        typeof(FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport.RadCheckBoxRecordingProvider),
        typeof(FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport.UltraButtonRecordingProvider),
    };

    /// <summary>
    /// Invokes a protected On… method of Control by reflection, which raises the matching event.
    /// </summary>
    static void Raise(Control control, string method) =>
        typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });

    [Theory]
    [MemberData(nameof(OneProviderOfEachAssembly))]
    public void OneHandlerForTwoEventsIsHookedAgainOnTheNextControl(Type providerOfTheAssembly)
    {
        // Every assembly uses the same full type name, so the lookup goes through the provider's
        // own assembly.
        Type list = providerOfTheAssembly.Assembly.GetType("FensaRex.TestComplete.ThirdPartyControls.EventHandlersList");
        // The list is created and attached as a provider, so it must derive from
        // BaseRecordingProvider.
        var provider = (BaseRecordingProvider)Activator.CreateInstance(list);
        var clicks = new Clicks();
        // One delegate is registered under both event names.
        foreach (string name in new[] { "Click", "DoubleClick" })
            list.GetMethod("RegisterEvent", new[] { typeof(string), typeof(Delegate) }).Invoke(provider, new object[] { name, new EventHandler(clicks.OnClick) });
        var host = new Host();
        Control first = new Control(), second = new Control();
        Assert.True(host.AttachRecording(provider, first));
        // Disposing before the second attach is what detaches the handler from the first control.
        host.DisposeRecording(provider);
        Assert.True(host.AttachRecording(provider, second));
        Raise(first, "OnClick");
        Raise(second, "OnClick");
        Raise(second, "OnDoubleClick");
        // Only the second control's click and double-click count; the first control's click no
        // longer arrives, so the total is 2.
        Assert.Equal(2, clicks.Count);
        // After the second dispose the handler is hooked to no control, and the count stays at 2.
        host.DisposeRecording(provider);
        Raise(second, "OnClick");
        Assert.Equal(2, clicks.Count);
    }

    [Theory]
    [MemberData(nameof(OneProviderOfEachAssembly))]
    public void TypeNamesResolveOrGiveNull(Type providerOfTheAssembly)
    {
        object provider = Activator.CreateInstance(providerOfTheAssembly);
        // FindType is a non-public instance method on the provider type itself.
        MethodInfo findType = providerOfTheAssembly.GetMethod("FindType", BindingFlags.Instance | BindingFlags.NonPublic);
        // A generic name with the arity suffix and a bracketed type argument resolves to the
        // closed type.
        Assert.Equal(typeof(List<int>), findType.Invoke(provider, new object[] { "System.Collections.Generic.List`1<System.Int32>" }));
        // Without the arity suffix the open type is not found.
        Assert.Null(findType.Invoke(provider, new object[] { "System.Collections.Generic.List<System.Int32>" }));
        // RecordingProviderHelpers is found by simple name within the same assembly; its public
        // static FindType accepts both an assembly-qualified name and a bare full name of a
        // Windows Forms type.
        MethodInfo helper = providerOfTheAssembly.Assembly.GetTypes().Single(t => t.Name == "RecordingProviderHelpers").GetMethod("FindType");
        Assert.Equal(typeof(CheckBox), helper.Invoke(null, new object[] { typeof(CheckBox).AssemblyQualifiedName }));
        Assert.Equal(typeof(CheckBox), helper.Invoke(null, new object[] { "System.Windows.Forms.CheckBox" }));
    }
}
