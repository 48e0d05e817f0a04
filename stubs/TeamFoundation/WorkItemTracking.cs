// Stand-in for the Team Foundation Server work-item client (not served here) and for its server
// (can't be had): only the members that 004 calls, backed by an in-memory store. A server is made
// with WorkItemServer.Create(uri, domain, login, password); a collection opened on that URI with
// other credentials is refused, as the real client refuses by throwing. Items are validated
// (required fields, limited value lists), saved with an id and a revision per save that keeps the
// state and the date it last changed; queries take the WIQL shapes that 004 sends.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Microsoft.TeamFoundation.WorkItemTracking.Client;

namespace Microsoft.TeamFoundation.Client
{
    public interface ICancelableAsyncResult : IAsyncResult
    {
        void Cancel();
    }

    public class TfsTeamProjectCollection
    {
        readonly Uri uri;
        readonly NetworkCredential credential;

        public TfsTeamProjectCollection(Uri uri, ICredentials credentials)
        {
            this.uri = uri;
            credential = credentials.GetCredential(uri, "Negotiate");
        }

        /// <summary>Connects to the server: unknown addresses and wrong logins throw.</summary>
        public object GetService(Type serviceType)
        {
            // An address with no server made by WorkItemServer.Create throws WebException here,
            // and wrong credentials throw UnauthorizedAccessException; the real client reports
            // these failures with its own Team Foundation exception types instead.
            if (!WorkItemServer.Servers.TryGetValue(uri.AbsoluteUri.TrimEnd('/'), out WorkItemServer server))
                throw new WebException("Unable to connect to " + uri);
            if (!string.Equals(server.Domain, credential.Domain, StringComparison.OrdinalIgnoreCase) || server.Login != credential.UserName || server.Password != credential.Password)
                throw new UnauthorizedAccessException("TF30063: You are not authorized to access " + uri + ".");
            // Only WorkItemStore is served; any other service type gives null here, while the real
            // collection also provides other services, such as version control.
            return serviceType == typeof(WorkItemStore) ? server.Store : null;
        }
    }
}

namespace Microsoft.TeamFoundation.WorkItemTracking.Client
{
    using Microsoft.TeamFoundation.Client;

    /// <summary>An in-memory work-item server (the stand-in's own: how runs make their data).</summary>
    public class WorkItemServer
    {
        internal static readonly Dictionary<string, WorkItemServer> Servers = new Dictionary<string, WorkItemServer>();
        internal string Domain, Login, Password;
        public Uri Uri { get; private set; }
        public WorkItemStore Store { get; private set; }

        public static WorkItemServer Create(Uri uri, string domain, string login, string password)
        {
            var server = new WorkItemServer { Uri = uri, Domain = domain, Login = login, Password = password };
            server.Store = new WorkItemStore(server);
            Servers[uri.AbsoluteUri.TrimEnd('/')] = server;
            return server;
        }
    }

    public class ReadOnlyList<T> : IEnumerable
    {
        internal readonly List<T> Items = new List<T>();
        public int Count => Items.Count;
        public T this[int index] => Items[index];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class ProjectCollection : ReadOnlyList<Project> { }
    public class WorkItemTypeCollection : ReadOnlyList<WorkItemType> { }
    public class FieldDefinitionCollection : ReadOnlyList<FieldDefinition> { }
    public class WorkItemCollection : ReadOnlyList<WorkItem> { }
    public class RevisionCollection : ReadOnlyList<Revision> { }
    public class AllowedValuesCollection : ReadOnlyList<string> { }

    public class AttachmentCollection : ReadOnlyList<Attachment>
    {
        public int Add(Attachment attachment)
        {
            Items.Add(attachment);
            return Items.Count - 1;
        }
    }

    /// <summary>
    /// A name that no field has gives null in this stub, unlike the real client, which throws
    /// FieldDefinitionNotExistException.
    /// </summary>
    public class FieldCollection : ReadOnlyList<Field>
    {
        /// <summary>The field of that name or reference name, or null.</summary>
        public Field this[string name] => Items.FirstOrDefault(f => f.Name == name || f.ReferenceName == name);
    }

    public enum FieldType { String, Integer, DateTime, PlainText, Html, TreePath, History, Double, Guid, Boolean }

    public class FieldDefinition
    {
        public FieldDefinition(string name, string referenceName, FieldType fieldType, bool required = false, params string[] allowedValues)
        {
            Name = name;
            ReferenceName = referenceName;
            FieldType = fieldType;
            IsRequired = required;
            AllowedValues.Items.AddRange(allowedValues);
        }

        public string Name { get; }
        public string ReferenceName { get; }
        public FieldType FieldType { get; }
        public bool IsRequired { get; }
        public bool IsComputed { get; internal set; }
        public AllowedValuesCollection AllowedValues { get; } = new AllowedValuesCollection();
    }

    public class WorkItemStore
    {
        internal readonly WorkItemServer Server;
        internal readonly List<WorkItem> Saved = new List<WorkItem>();
        int attachments;
        internal WorkItemStore(WorkItemServer server) { Server = server; }

        public ProjectCollection Projects { get; } = new ProjectCollection();

        public Project AddProject(string name)
        {
            var project = new Project(this, name);
            Projects.Items.Add(project);
            return project;
        }

        public WorkItemCollection Query(string wiql, IDictionary context) => new Query(this, wiql, context, false).RunQuery();

        internal Uri Upload(Attachment attachment)
        {
            attachment.Content = File.ReadAllBytes(attachment.Path);
            return new Uri(Server.Uri.AbsoluteUri.TrimEnd('/') + "/Attachments/" + ++attachments + "/" + Uri.EscapeDataString(attachment.Name));
        }
    }

    public class Project
    {
        internal Project(WorkItemStore store, string name) { Store = store; Name = name; }
        public string Name { get; }
        public WorkItemStore Store { get; }
        public WorkItemTypeCollection WorkItemTypes { get; } = new WorkItemTypeCollection();

        /// <summary>A work-item type with the system fields, its states (the first is a new item's) and its own fields.</summary>
        public WorkItemType AddWorkItemType(string name, string[] states, params FieldDefinition[] fields)
        {
            var type = new WorkItemType(this, name);
            type.FieldDefinitions.Items.AddRange(new[]
            {
                new FieldDefinition("ID", "System.Id", FieldType.Integer) { IsComputed = true },
                new FieldDefinition("Title", "System.Title", FieldType.String, true),
                new FieldDefinition("Description", "System.Description", FieldType.PlainText),
                new FieldDefinition("Team Project", "System.TeamProject", FieldType.String) { IsComputed = true },
                new FieldDefinition("Work Item Type", "System.WorkItemType", FieldType.String) { IsComputed = true },
                new FieldDefinition("State", "System.State", FieldType.String, true, states),
                new FieldDefinition("State Change Date", "Microsoft.VSTS.Common.StateChangeDate", FieldType.DateTime) { IsComputed = true },
            });
            type.FieldDefinitions.Items.AddRange(fields);
            WorkItemTypes.Items.Add(type);
            return type;
        }
    }

    public class WorkItemType
    {
        internal WorkItemType(Project project, string name) { Project = project; Name = name; }
        public string Name { get; }
        public Project Project { get; }
        public WorkItemStore Store => Project.Store;
        public FieldDefinitionCollection FieldDefinitions { get; } = new FieldDefinitionCollection();

        public WorkItem NewWorkItem() => new WorkItem(this);
    }

    public class Field
    {
        internal readonly FieldDefinition Definition;
        internal readonly WorkItem Item;
        internal Field(FieldDefinition definition, WorkItem item, object value) { Definition = definition; Item = item; this.value = OriginalValue = value; }

        public string Name => Definition.Name;
        public string ReferenceName => Definition.ReferenceName;
        public object OriginalValue { get; internal set; }
        internal object value;

        public object Value
        {
            get => value;
            set
            {
                if (Item != null && !IsEditable) throw new InvalidOperationException("The field " + Name + " is not editable.");
                this.value = value;
            }
        }

        public bool IsEditable => Item != null && Item.IsOpen && !Definition.IsComputed;
        public bool IsLimitedToAllowedValues => Definition.AllowedValues.Count > 0;
        /// <summary>
        /// HasAllowedValuesList is always equal to IsLimitedToAllowedValues here, while the real
        /// client can have a list of suggested values without limiting the field to it.
        /// </summary>
        public bool HasAllowedValuesList => Definition.AllowedValues.Count > 0;
        public AllowedValuesCollection AllowedValues => Definition.AllowedValues;

        public bool IsValid
        {
            get
            {
                string text = Convert.ToString(Value);
                if (string.IsNullOrEmpty(text)) return !Definition.IsRequired;
                return !IsLimitedToAllowedValues || AllowedValues.Items.Contains(text);
            }
        }
    }

    public class Attachment
    {
        internal string Path;
        internal byte[] Content;

        public Attachment(string path, string comment)
        {
            if (!File.Exists(path)) throw new FileNotFoundException("The attachment file was not found.", path);
            Path = path;
            Name = System.IO.Path.GetFileName(path);
            Comment = comment;
        }

        public string Name { get; }
        public string Comment { get; }
        /// <summary>Set when the work item is saved and the file is uploaded.</summary>
        public Uri Uri { get; internal set; }
    }

    public class Revision
    {
        internal Revision(FieldCollection fields) { Fields = fields; }
        public FieldCollection Fields { get; }
    }

    public class WorkItem
    {
        readonly WorkItemType type;

        internal WorkItem(WorkItemType type)
        {
            this.type = type;
            IsOpen = true;
            foreach (FieldDefinition d in type.FieldDefinitions)
                Fields.Items.Add(new Field(d, this, null));
            Set("System.TeamProject", type.Project.Name);
            Set("System.WorkItemType", type.Name);
            AllowedValuesCollection states = Fields["System.State"].AllowedValues;
            Set("System.State", states.Count > 0 ? states[0] : "New");
        }

        /// <summary>Sets a field as the server does, also one that the user can't edit.</summary>
        void Set(string referenceName, object value) => Fields[referenceName].value = value;

        public int Id { get; private set; }
        public bool IsOpen { get; private set; }
        public FieldCollection Fields { get; } = new FieldCollection();
        public AttachmentCollection Attachments { get; } = new AttachmentCollection();
        public RevisionCollection Revisions { get; } = new RevisionCollection();

        public string Title => Convert.ToString(Fields["System.Title"].Value);
        public string Description => Convert.ToString(Fields["System.Description"].Value);

        /// <summary>The form of the item's type, with the fields in their order.</summary>
        public string DisplayForm =>
            "<Form><Layout>" + string.Concat(Fields.Items.Select(f => "<Control FieldName=\"" + f.ReferenceName + "\" Label=\"" + f.Name + "\" />")) + "</Layout></Form>";

        public void Open() => IsOpen = true;

        public bool IsValid() => Fields.Items.All(f => f.IsValid);

        public void Save()
        {
            // An invalid item throws InvalidOperationException here, whereas the real client
            // throws its ValidationException.
            if (!IsValid()) throw new InvalidOperationException("TF26201: This work item has unsupported fields, or user does not have permissions.");
            if (Id == 0)
            {
                Id = type.Store.Saved.Count + 1;
                type.Store.Saved.Add(this);
                Set("System.Id", Id);
            }
            Field state = Fields["System.State"];
            if (Revisions.Count == 0 || !Equals(state.Value, state.OriginalValue))
                Set("Microsoft.VSTS.Common.StateChangeDate", DateTime.Now);
            foreach (Attachment a in Attachments)
                if (a.Uri == null) a.Uri = type.Store.Upload(a);
            var snapshot = new FieldCollection();
            foreach (Field f in Fields)
            {
                f.OriginalValue = f.Value;
                snapshot.Items.Add(new Field(f.Definition, null, f.Value));
            }
            Revisions.Items.Add(new Revision(snapshot));
        }
    }

    /// <summary>
    /// Runs the WIQL that 004 sends: SELECT … FROM WorkItems WHERE conditions joined by AND, each
    /// "[Reference.Name] op value" with op one of = &lt;&gt; &gt;= &lt;= &gt; &lt; and the value a
    /// @variable or a 'literal'; dates are parsed as the caller's culture writes them.
    /// </summary>
    public class Query
    {
        readonly WorkItemStore store;
        readonly string wiql;
        readonly IDictionary context;

        public Query(WorkItemStore store, string wiql, IDictionary context, bool dayPrecision)
        {
            // dayPrecision is ignored, so dates are compared with their time of day, while the
            // real client compares by day only when it is true.
            this.store = store;
            this.wiql = wiql;
            this.context = context;
        }

        class Result : ICancelableAsyncResult
        {
            public WorkItemCollection Items;
            public bool IsCompleted => true;
            public System.Threading.WaitHandle AsyncWaitHandle => new System.Threading.ManualResetEvent(true);
            public object AsyncState => null;
            public bool CompletedSynchronously => true;
            public void Cancel() { }
        }

        /// <summary>
        /// The query has already run to the end before BeginQuery returns, and Cancel does nothing,
        /// unlike the real client, which runs the query asynchronously.
        /// </summary>
        public ICancelableAsyncResult BeginQuery() => new Result { Items = RunQuery() };

        public WorkItemCollection EndQuery(ICancelableAsyncResult result) => ((Result)result).Items;

        public WorkItemCollection RunQuery()
        {
            string where = Regex.Match(wiql, @"\bWHERE\b(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline).Groups[1].Value;
            var conditions = Regex.Split(where, @"\bAND\b", RegexOptions.IgnoreCase).Select(c => c.Trim()).Where(c => c.Length > 0).Select(c =>
            {
                Match m = Regex.Match(c, @"^\[(?<field>[^\]]+)\]\s*(?<op><>|>=|<=|=|>|<)\s*(?:@(?<var>\w+)|'(?<literal>[^']*)')$");
                if (!m.Success) throw new ArgumentException("TF51005: The query references an unsupported condition: " + c);
                object value = m.Groups["var"].Success ? context[m.Groups["var"].Value] : m.Groups["literal"].Value;
                return new { Field = m.Groups["field"].Value, Op = m.Groups["op"].Value, Value = value };
            }).ToList();
            var result = new WorkItemCollection();
            // A field name that no item has makes its condition false for every item here, while
            // the real store rejects such a query.
            result.Items.AddRange(store.Saved.Where(item => conditions.All(c => Compare(item.Fields[c.Field]?.Value, c.Op, c.Value))));
            return result;
        }

        static bool Compare(object actual, string op, object wanted)
        {
            if (actual == null) return false;
            int order = actual is DateTime date
                ? date.CompareTo(DateTime.Parse(Convert.ToString(wanted)))
                : string.Compare(Convert.ToString(actual), Convert.ToString(wanted), StringComparison.OrdinalIgnoreCase);
            switch (op)
            {
                case "=": return order == 0;
                case "<>": return order != 0;
                case ">=": return order >= 0;
                case "<=": return order <= 0;
                case ">": return order > 0;
                default: return order < 0;
            }
        }
    }
}
