// Stand-in for the test tool as the host that loads recording and actions providers into the
// tested program (the test tool is a host program, not rebuilt). It implements the interop
// interfaces the SDK (019) talks to: the event source, the recording event, the parameters
// provider, the log and the standard actions. It prints each processed event with its data, naming
// event types and data keys by the Guid fields of the provider's assembly and of the SDK, and each
// log entry and standard action it receives. Parameters come from the setting
// TC_PROVIDER_PARAMETERS ("Name=Value;Name=Value").
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.CustomControls.InteropInterfaces;

namespace FensaRex.TestComplete.RecordingHost
{
    public class RecordedEvent : ItcCustomControlRecordingEvent
    {
        public string Type;
        public readonly Dictionary<string, object> Data = new Dictionary<string, object>();

        public void SetData(string key, object value) => Data[key] = value;

        public bool GetData(string key, out object value) => Data.TryGetValue(key, out value);
    }

    public class Host : ItcCustomControlsEventSource, ItcCustomControlParametersProvider, ItcCustomControlsLogProvider, ItcCustomControlsStdActionsProvider
    {
        public bool Recording = true;
        public readonly List<string> Lines = new List<string>();
        readonly Dictionary<string, string> names = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        void Print(string line)
        {
            Lines.Add(line);
            Console.WriteLine(line);
        }

        /// <summary>Learns the names of the Guid fields declared in the assembly.</summary>
        void LearnNames(Assembly assembly)
        {
            foreach (Type type in assembly.GetTypes())
                foreach (FieldInfo field in type.GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
                    if (field.FieldType == typeof(Guid) && field.IsInitOnly)
                    {
                        string key = "{" + ((Guid)field.GetValue(null)).ToString() + "}";
                        if (!names.ContainsKey(key)) names[key] = field.Name;
                    }
        }

        public string Name(string key) => names.TryGetValue(key, out string name) ? name : key;

        static object Call(object target, Type declaring, string method, params object[] args) =>
            declaring.GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(target, args);

        /// <summary>Calls the provider's private InitializeRecordingProvider, as the test tool does.</summary>
        public bool AttachRecording(BaseRecordingProvider provider, object control, string key = "Control")
        {
            LearnNames(typeof(BaseRecordingProvider).Assembly);
            LearnNames(provider.GetType().Assembly);
            bool accepted = (bool)Call(provider, typeof(BaseRecordingProvider), "InitializeRecordingProvider", control, this, this, key);
            Print(provider.GetType().Name + (accepted ? " attached to " : " refused ") + control.GetType().Name);
            return accepted;
        }

        public void DisposeRecording(BaseRecordingProvider provider) => Call(provider, typeof(BaseRecordingProvider), "DisposeRecordingProvider");

        /// <summary>Calls the provider's private InitializeActionsProvider with the SDK's log and standard actions over this host.</summary>
        public bool AttachActions(BaseActionsProvider provider, object control)
        {
            Assembly sdk = typeof(BaseActionsProvider).Assembly;
            object log = Activator.CreateInstance(sdk.GetType("FensaRex.TestComplete.CustomControls.LogProvider"), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { this }, null);
            object actions = Activator.CreateInstance(sdk.GetType("FensaRex.TestComplete.CustomControls.StdActionsProvider"), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { this }, null);
            bool accepted = (bool)Call(provider, typeof(BaseActionsProvider), "InitializeActionsProvider", control, this, log, actions);
            Print(provider.GetType().Name + (accepted ? " attached to " : " refused ") + control.GetType().Name);
            return accepted;
        }

        public void DisposeActions(BaseActionsProvider provider) => Call(provider, typeof(BaseActionsProvider), "DisposeActionsProvider");

        /// <summary>Reads a member marked [AccessibleMember], as a script does through the CustomControl object.</summary>
        public object GetMember(object provider, string name) => Accessible(provider, name).GetValue(provider, null);

        public void SetMember(object provider, string name, object value) => Accessible(provider, name).SetValue(provider, value, null);

        static PropertyInfo Accessible(object provider, string name) =>
            provider.GetType().GetProperties().First(p => p.Name == name && p.IsDefined(typeof(AccessibleMemberAttribute), true));

        public object CreateRecordingEvent(string eventType) => Recording ? new RecordedEvent { Type = eventType } : null;

        public bool ProcessRecordingEvent(ItcCustomControlRecordingEvent recordingEvent, object customControl, string controlHookObjectKey)
        {
            var e = (RecordedEvent)recordingEvent;
            Print(Name(e.Type) + " " + string.Join(", ", e.Data.Select(d => Name(d.Key) + "=" + d.Value)));
            return true;
        }

        public bool IsRecordingInProgress() => Recording;

        public string GetParameter(string parameterName) =>
            (Environment.GetEnvironmentVariable("TC_PROVIDER_PARAMETERS") ?? "").Split(';')
                .Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2 && p[0] == parameterName).Select(p => p[1]).FirstOrDefault();

        public void Event(string message, string description, int priority) => Print("Log.Event " + message + " | " + description + " (" + priority + ")");
        public void Message(string message, string description, int priority) => Print("Log.Message " + message + " | " + description + " (" + priority + ")");
        public void Warning(string message, string description, int priority) => Print("Log.Warning " + message + " | " + description + " (" + priority + ")");
        public void Error(string message, string description, int priority) => Print("Log.Error " + message + " | " + description + " (" + priority + ")");

        public void Click(int screenX, int screenY, int mouseButton, int shiftKey) => Print("Click " + screenX + ", " + screenY + ", " + (MouseButton)mouseButton + ", " + (ShiftKey)shiftKey);
        public void DblClick(int screenX, int screenY, int mouseButton, int shiftKey) => Print("DblClick " + screenX + ", " + screenY + ", " + (MouseButton)mouseButton + ", " + (ShiftKey)shiftKey);
        public void Drag(int screenX, int screenY, int toX, int toY, int mouseButton, int shiftKey) => Print("Drag " + screenX + ", " + screenY + " to " + toX + ", " + toY + ", " + (MouseButton)mouseButton + ", " + (ShiftKey)shiftKey);
        public void Keys(string keys) => Print("Keys " + keys);
        public void HoverMouse(int screenX, int screenY) => Print("HoverMouse " + screenX + ", " + screenY);
        public void MouseWheel(int delta, int shiftKey) => Print("MouseWheel " + delta + ", " + (ShiftKey)shiftKey);
    }
}
