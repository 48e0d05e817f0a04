/*
 * COM-visible wrappers over the Team Foundation work item tracking client that let a COM caller
 * browse and edit work items. TFSItemCreator.OpenServer connects with the given credentials and
 * returns a TFSServer, and from there the caller steps down through TFSProject, TFSItemType,
 * TFSItem and TFSFields. Each wrapper keeps only a reference to the client object it was built
 * from, and each property or indexer read builds a fresh wrapper over that same object. Field
 * edits made through any TFSField therefore land on the shared WorkItem and reach the server only
 * through TFSItem.Save. Name lookups, and most indexers, return null instead of throwing when
 * nothing matches.
 */
using System;
using System.Linq;
using Microsoft.TeamFoundation.WorkItemTracking.Client;

namespace NORSABEX
{
    /// <summary>
    /// Exposes an allowed-values collection to COM as a count, an indexer and one joined string.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("2B743E89-4155-49ed-ABD1-0A928A46A57B")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSValueList
    {
        AllowedValuesCollection Items;

        public TFSValueList(AllowedValuesCollection anItems)
        {
            Items = anItems;
        }

        public int Count
        {
            get
            {
                return Items.Count;
            }
        }

        public string this[int Index]
        {
            get
            {
                return Items[Index].ToString();
            }
        }
        /// <summary>
        /// Joins the values with CRLF and no trailing separator, so "New","Active" gives
        /// "New\r\nActive" and an empty collection gives "".
        /// </summary>
        public string CRLFList
        {
            get
            {
                string result = "";
                foreach (string s in Items)
                {
                    // The test is on the text built so far, so leading empty values add nothing:
                    // "", "A" yields "A" rather than "\r\nA".
                    if (result == "")
                        result = s;
                    else
                        result = result + "\r\n" + s;
                }
                return result;
            }
        }
    };

    /// <summary>
    /// Wraps one Field of a work item. Reads and writes go straight to that Field, so several
    /// TFSField objects over the same field see each other's changes.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("835D775D-EED9-4fa7-8CE5-15EA277D1F63")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSField
    {
        Field Fld;

        public TFSField(Field aFld)
        {
            Fld = aFld;
        }

        public string Name
        {
            get
            {
                return Fld.Name;
            }
        }

        /// <summary>
        /// Returns the reference name (the dotted name used in queries), not the field's data type.
        /// </summary>
        public string TFSType
        {
            get
            {
                return Fld.ReferenceName;
            }
        }
        public string CurrentValue
        {
            get
            {
                // A null value is returned as "", so a COM caller cannot tell an unset field from
                // an empty one.
                if (Fld.Value == null)
                    return "";
                else
                    return Fld.Value.ToString();
            }
            set
            {
                // Assigns the string to the field's value on the work item in memory; nothing is
                // sent until the owning TFSItem is saved.
                Fld.Value = value;
            }
        }

        public string InitialValue
        {
            get
            {
                // The value as it was loaded, before changes made in this session; null is
                // returned as "", as in CurrentValue.
                if (Fld.OriginalValue == null)
                    return "";
                else
                    return Fld.OriginalValue.ToString();
            }
        }

        public bool Valid
        {
            get
            {
                return Fld.IsValid;
            }
        }

        public bool Editable
        {
            get
            {
                return Fld.IsEditable;
            }
        }

        public bool FixedList
        {
            get
            {
                return Fld.IsLimitedToAllowedValues;
            }
        }

        public TFSValueList PossibleValues
        {
            get
            {
                // Returns null when the field has no allowed-values list, so callers must test for
                // null before reading Count.
                if (!Fld.HasAllowedValuesList)
                    return null;
                else
                    return new TFSValueList(Fld.AllowedValues);
            }
        }
    }

    /// <summary>
    /// Wraps a work item's field collection, with lookup by display name, by reference name or by
    /// position.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("212A2EF3-4FDF-46a6-B767-D9A528983669")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSFields
    {
        FieldCollection Fields;
        public TFSFields(FieldCollection aFields)
        {
            Fields = aFields;
        }

        /// <summary>
        /// Linear scan with case-sensitive ordinal comparison; the first field whose display name
        /// matches wins, and null means no match.
        /// </summary>
        public TFSField GetByName(string FieldName)
        {
            foreach (Field f in Fields)
            {
                if (f.Name == FieldName)
                    return new TFSField(f);
            }
            return null;
        }
        /// <summary>
        /// Same scan as GetByName, but matched against the reference name, for example a name such
        /// as System.Title.
        /// </summary>
        public TFSField GetByTypeName(string FieldTypeName)
        {
            foreach (Field f in Fields)
            {
                if (f.ReferenceName == FieldTypeName)
                    return new TFSField(f);
            }
            return null;
        }

        public int Count
        {
            get
            {
                return Fields.Count;
            }
        }

        public TFSField this[int Index]
        {
            get
            {
                // An out-of-range index gives null instead of an exception; a valid one gives a
                // new wrapper over the same Field on each call.
                if ((Index < 0) || (Index >= Fields.Count))
                    return null;
                else
                    return new TFSField(Fields[Index]);
            }
        }
    }

    /// <summary>
    /// Read-only view of one attachment's name, comment and address.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("2265E21E-A3C7-405a-BA95-B2C651775796")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSAttachment
    {
        Attachment Attachment;

        public TFSAttachment(Attachment anAttachment)
        {
            Attachment = anAttachment;
        }

        public string Name
        {
            get
            {
                return Attachment.Name;
            }
        }

        public string Comment
        {
            get
            {
                return Attachment.Comment;
            }
        }

        public string URI
        {
            get
            {
                // The whole address; an attachment not saved yet has none.
                return Attachment.Uri == null ? null : Attachment.Uri.AbsoluteUri;
            }
        }
    }

    /// <summary>
    /// Wraps a work item's attachment collection and lets callers add files to it.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("0FEAEB00-1926-49c2-8672-FA222B033B40")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSAttachments
    {
        AttachmentCollection Attachments;

        public TFSAttachments(AttachmentCollection anAttachments)
        {
            Attachments = anAttachments;
        }

        public TFSAttachment Add(string AttachmentFileName, string Comment)
        {
            try
            {
                // The file name is taken as a path to a local file. The new attachment becomes
                // part of the item's pending changes and goes to the server with the item's next
                // Save.
                Attachment a = new Attachment(AttachmentFileName, Comment);
                Attachments.Add(a);
                return new TFSAttachment(a);
            }
            catch
            {
                // Any failure while creating or adding the attachment, such as a missing file, is
                // swallowed and reported only as null.
                return null;
            }
        }

        public int Count
        {
            get
            {
                return Attachments.Count;
            }
        }

        public TFSAttachment this[int Index]
        {
            get
            {
                // Out-of-range indexes return null, matching the other collection wrappers.
                if ((Index < 0) || (Index >= Attachments.Count))
                    return null;
                else
                    return new TFSAttachment(Attachments[Index]);
            }
        }
    }

    /// <summary>
    /// Wraps one WorkItem. Most members call OpenItem first so that the full item is loaded before
    /// fields, attachments or text are read.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("3BFBEA4B-533E-40a6-B142-E8796CF7A2CF")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSItem
    {
        WorkItem Item;
        /// <summary>
        /// Open runs only when the item is not already open, so repeated property reads do not
        /// reopen it and unsaved edits are kept.
        /// </summary>
        private void OpenItem()
        {
            if (!Item.IsOpen)
                Item.Open();
        }
        public TFSItem(WorkItem anItem)
        {
            Item = anItem;
        }

        public TFSFields Fields
        {
            get
            {
                OpenItem();
                // Every read returns a new TFSFields, but all of them share Item.Fields, so edits
                // made through one are visible through the others and are saved together.
                return new TFSFields(Item.Fields);
            }
        }

        public TFSAttachments Attachments
        {
            get
            {
                OpenItem();
                return new TFSAttachments(Item.Attachments);
            }
        }

        public string Form
        {
            get
            {
                OpenItem();
                // The item's display form as the client library supplies it, returned without
                // parsing.
                return Item.DisplayForm;
            }
        }

        public string Id
        {
            get
            {
                // Reads Id without opening the item. A new, unsaved item has Id 0, which gives
                // "0".
                return Item.Id.ToString();
            }
        }

        public string Subject
        {
            get
            {
                OpenItem();
                return Item.Title;
            }
        }

        public string Description
        {
            get
            {
                OpenItem();
                return Item.Description;
            }
        }

        /// <summary>
        /// Opens the item if needed, validates it, and writes it to the server only if every field
        /// is valid.
        /// </summary>
        public bool Save()
        {
            OpenItem();
            // When validation fails the method returns false without contacting the server, and
            // the caller can find the offending fields through TFSField.Valid. Exceptions from
            // Item.Save itself are not caught and reach the caller.
            if (Item.IsValid())
            {
                Item.Save();
                return true;
            }
            else
                return false;
        }
    }

    /// <summary>
    /// Wraps the result of a work item query, giving access by position or by Id.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("9E074FAD-FCEA-4ce7-800B-C03CED17340E")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSItems
    {
        WorkItemCollection Items;

        public TFSItems(WorkItemCollection anItems)
        {
            Items = anItems;
        }

        public int Count
        {
            get
            {
                return Items.Count;
            }
        }

        /// <summary>
        /// Compares the decimal text of each Id with the argument, so "42" matches item 42 but
        /// "042" or " 42" do not. Only items in this result set are searched.
        /// </summary>
        public TFSItem GetItemById(string Id)
        {
            foreach (WorkItem w in Items)
            {
                if (w.Id.ToString() == Id)
                    return new TFSItem(w);
            }
            return null;
        }
        
        public TFSItem this[int Index]
        {
            get
            {
                if ((Index < 0) || (Index >= Items.Count))
                    return null;
                else
                    return new TFSItem(Items[Index]);
            }
        }
    }

    /// <summary>
    /// Describes a field as defined on a work item type, without any item's value, unlike TFSField.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("6D3A1D2A-D202-405c-87A1-2DC81744B42B")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSFiedlDefinition
    {
        FieldDefinition Field;
        public TFSFiedlDefinition(FieldDefinition aField)
        {
            Field = aField;
        }

        public string Name
        {
            get
            {
                return Field.Name;
            }
        }

        public string Type
        {
            get
            {
                // The name of the FieldType enum value, such as "String" or "Integer".
                return Field.FieldType.ToString();
            }
        }

        public string ReferenceName
        {
            get
            {
                return Field.ReferenceName;
            }
        }

        public TFSValueList PossibleItems
        {
            get
            {
                // An empty allowed-values list gives null here, whereas TFSField.PossibleValues
                // tests HasAllowedValuesList instead.
                if (Field.AllowedValues.Count == 0)
                    return null;
                else
                    return new TFSValueList(Field.AllowedValues);
            }
        }
    }

    /// <summary>
    /// Indexed view over a work item type's field definitions.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("66B06980-4036-4dc8-88A6-399D0F1E580B")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSFiedlDefinitions
    {
        FieldDefinitionCollection Fields;
        public TFSFiedlDefinitions(FieldDefinitionCollection aFields)
        {
            Fields = aFields;
        }

        public int Count
        {
            get
            {
                return Fields.Count;
            }
        }

        public TFSFiedlDefinition this[int Index]
        {
            get
            {
                if ((Index < 0) || (Index >= Fields.Count))
                    return null;
                else
                    return new TFSFiedlDefinition(Fields[Index]);
            }
        }
    }

    /// <summary>
    /// Wraps a work item type: creates new items of the type, queries existing ones and exposes its
    /// field definitions.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("7A4937CB-15A7-4f66-9EFE-0E891484F6A5")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSItemType
    {
        WorkItemType ItemType;

        public TFSItemType(WorkItemType AnItemType)
        {
            ItemType = AnItemType;
        }

        public string Name
        {
            get
            {
                return ItemType.Name;
            }
        }

        public TFSItem CreateNewItem()
        {
            // The new item exists only in memory until a TFSItem.Save on it succeeds.
            return new TFSItem(ItemType.NewWorkItem());
        }

        public TFSItems Items
        {
            get
            {
                // The hashtable keys match the @project and @itemtype parameters in the query
                // text, so changing either key name means changing the query as well.
                System.Collections.Hashtable vars = new System.Collections.Hashtable();
                vars.Add("project", ItemType.Project.Name);
                vars.Add("itemtype", ItemType.Name);

                // Runs the query again on every read and returns every item of this type in this
                // project.
                return new TFSItems(ItemType.Store.Query("SELECT [System.Id], [System.WorkItemType], [System.AssignedTo], [System.CreatedBy], [System.Title] FROM WorkItems WHERE [System.TeamProject] = @project AND [System.WorkItemType] = @itemtype", vars));
            }
        }

        /// <summary>
        /// Tests one revision: its "State Change Date" must fall between From and To inclusive, and
        /// its State must equal ToState exactly, case included. A missing field or null value
        /// counts as no match. For example, with From 1 March and To 31 March, a revision dated 15
        /// March in state "Resolved" matches ToState "Resolved", while one dated 1 April does not.
        /// </summary>
        bool IsValidItem(DateTime From, DateTime To, string ToState, Revision CurrentRevision)
        {
            FieldCollection CurrentFields = CurrentRevision.Fields;
            Field s = CurrentFields["State Change Date"];
            if (s == null)
                return false;
            if (s.Value == null)
                return false;
            DateTime stateChangeDate = (DateTime)s.Value;
            if ((stateChangeDate < From) || (stateChangeDate > To))
                return false;

            s = CurrentFields["State"];
            if (s == null)
                return false;
            if (s.Value == null)
                return false;
            if (s.Value.ToString() != ToState)
                return false;
            return true;
        }

        /// <summary>
        /// Returns the Ids of items that reached ToState between From and To. Each Id is followed
        /// by CRLF, including the last, so two hits give "12\r\n57\r\n" and no hits give "".
        /// </summary>
        public string GetIdsForItemsByHistory(DateTime From, DateTime To, string ToState)
        {
            System.Collections.Hashtable vars = new System.Collections.Hashtable();
            vars.Add("project", ItemType.Project.Name);
            vars.Add("itemtype", ItemType.Name);

            // The server query narrows candidates to items whose current StateChangeDate is not
            // before From (an item may have changed state again after To). Revision history is
            // then checked to confirm that some revision reached ToState within the range. The
            // date is inserted with the local culture's DateTime.ToString(), so the server must
            // parse that format.
            Query q = new Query(ItemType.Store, "SELECT [System.Id], [System.WorkItemType], [System.AssignedTo], [System.CreatedBy], [System.Title] FROM WorkItems WHERE [System.TeamProject] = @project AND [System.WorkItemType] = @itemtype AND [Microsoft.VSTS.Common.StateChangeDate] >= '"+From.ToString()+"'", vars, false);

            // EndQuery is called at once on the BeginQuery result, so the call waits until the
            // query finishes and the method stays synchronous.
            Microsoft.TeamFoundation.Client.ICancelableAsyncResult r = q.BeginQuery();
            WorkItemCollection wic = q.EndQuery(r);

            string s = "";
            for (int zz = 0; zz < wic.Count; zz++)
            {
                WorkItem i = wic[zz];
                if (i != null)
                {
                    RevisionCollection rc = i.Revisions;
                    if (rc != null)
                        for (int z = 0; z < rc.Count; z++)
                        {
                            // Revisions are checked from first to last, and the loop stops at the
                            // first match, so each item appears at most once however many
                            // revisions qualify.
                            if (IsValidItem(From, To, ToState, rc[z]))
                            {
                                s = s + i.Id + "\r\n";
                                break;
                            }
                        }
                }
            }
            return s;
        }

        public TFSFiedlDefinitions Fields
        {
            get
            {
                return new TFSFiedlDefinitions(ItemType.FieldDefinitions);
            }
        }
    }

    /// <summary>
    /// Indexed view over a project's work item types.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("3392DD35-D64E-4442-9E69-06D7AECE2779")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSItemTypes
    {
        WorkItemTypeCollection ItemTypes;

        public TFSItemTypes(WorkItemTypeCollection aItemTypes)
        {
            ItemTypes = aItemTypes;
        }

        public int Count
        {
            get
            {
                return ItemTypes.Count;
            }
        }

        public TFSItemType this[int Index]
        {
            get
            {
                if ((Index < 0) || (Index >= ItemTypes.Count))
                    return null;
                else
                    return new TFSItemType(ItemTypes[Index]);
            }
        }
    }

    /// <summary>
    /// Wraps a project and finds its work item types by position or by name.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("C1A6F9E1-3625-4e75-BEFA-BE69BEECD840")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSProject
    {
        Project Proj;
        public TFSProject(Project aProject)
        {
            Proj = aProject;
        }


        public string Name
        {
            get
            {
                return Proj.Name;
            }
        }

        public TFSItemTypes ItemTypes
        {
            get
            {
                return new TFSItemTypes(Proj.WorkItemTypes);
            }
        }

        /// <summary>
        /// Linear scan with case-sensitive ordinal comparison on the type name; null if none
        /// matches.
        /// </summary>
        WorkItemType FindItemType(string ItemTypeName)
        {
            foreach (WorkItemType p in Proj.WorkItemTypes)
            {
                if (p.Name == ItemTypeName)
                    return p;
            }
            return null;
        }

        /// <summary>
        /// An unknown type name gives null rather than an exception.
        /// </summary>
        public TFSItemType OpenItemType(string ItemTypeName)
        {
            WorkItemType w = FindItemType(ItemTypeName);
            if (w == null)
                return null;
            else
                return new TFSItemType(w);
        }


    }

    /// <summary>
    /// Indexed view over the projects in the work item store.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("7BE041AB-EF20-4a28-9CE3-71BF8908EF84")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSProjects
    {
        ProjectCollection Projects;
        public TFSProjects(ProjectCollection aProjects)
        {
            Projects = aProjects;
        }

        public int Count
        {
            get
            {
                return Projects.Count;
            }
        }

        public TFSProject this[int Index]
        {
            get
            {
                if ((Index < 0) || (Index >= Projects.Count))
                    return null;
                else
                    return new TFSProject(Projects[Index]);
            }
        }
    }

    /// <summary>
    /// Root of the navigation chain, holding the connected work item store that every lower wrapper
    /// reaches through.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("CA40825F-EBB5-4669-ABAF-AA1709D8A992")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSServer
    {
        WorkItemStore WIStore;
        public TFSServer(WorkItemStore aWIStore)
        {
            WIStore = aWIStore;
        }

        public TFSProjects Projects
        {
            get
            {
                return new TFSProjects(WIStore.Projects);
            }
        }

        /// <summary>
        /// Linear scan with case-sensitive ordinal comparison on the project name; the first match
        /// wins, and null means none.
        /// </summary>
        private Project FindProject(string ProjectName)
        {
            foreach (Project p in WIStore.Projects)
            {
                if (p.Name == ProjectName)
                    return p;
            }
            return null;
        }

        public TFSProject OpenProject(string ProjectName)
        {
            Project p = FindProject(ProjectName);
            if (p == null)
                return null;
            else
                return new TFSProject(p);
        }

    }

    /// <summary>
    /// Entry point for COM callers: it needs no arguments to create and yields a connected
    /// TFSServer.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("5DBCFFE5-FDE5-4331-824F-B3D01FD50F07")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TFSItemCreator
    {
        /// <summary>
        /// Builds network credentials from login, password and domain, connects to the collection
        /// at the given URL and asks it for the work item store service.
        /// </summary>
        private WorkItemStore FindServer(string anURL, string aDomain, string aLogin, string aPassword)
        {
            try
            {
                System.Net.ICredentials ReadCredentials;
                ReadCredentials = new System.Net.NetworkCredential(aLogin, aPassword, aDomain);
    
                Uri serverUri = new Uri(anURL);
                Microsoft.TeamFoundation.Client.TfsTeamProjectCollection tfs =
                    new Microsoft.TeamFoundation.Client.TfsTeamProjectCollection(serverUri, ReadCredentials);
                return (WorkItemStore)tfs.GetService(typeof(WorkItemStore));
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns null whenever FindServer fails, so a null result is the only sign that the
        /// connection did not succeed.
        /// </summary>
        public TFSServer OpenServer(string URL, string Domain, string Login, string Password)
        {
            WorkItemStore w = FindServer(URL, Domain, Login, Password);
            if (w == null)
                return null;
            else
                return new TFSServer(w);
        }


    }


}
