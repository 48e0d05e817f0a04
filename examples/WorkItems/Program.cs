// Does a script's part with the work-item wrapper (004): connects to a work-item server made in the
// stand-in on this machine, browses it, creates and saves items with an attachment, and asks for
// the items that entered a state in a date range.
//   mono WorkItemsExample.exe [server-url]      (default http://localhost:8080/tfs)
using System;
using System.IO;
using Microsoft.TeamFoundation.WorkItemTracking.Client;
using NORSABEX;

public static class WorkItemsExample
{
    /// <summary>The server's data: project "Shop" with the item type "Bug".</summary>
    public static void MakeServer(string url)
    {
        // Creates the server at the given URL with a domain, a user and a password. OpenServer is
        // later tried against these credentials with a wrong password and then a right one.
        var server = WorkItemServer.Create(new Uri(url), "CORP", "alice", "secret");
        server.Store.AddProject("Shop").AddWorkItemType("Bug", new[] { "Active", "Resolved", "Closed" },
            new FieldDefinition("Priority", "Microsoft.VSTS.Common.Priority", FieldType.Integer, true, "1", "2", "3"),
            new FieldDefinition("Found In", "Shop.FoundIn", FieldType.String));
        server.Store.AddProject("Warehouse").AddWorkItemType("Task", new[] { "To Do", "Done" });
    }

    public static void Main(string[] args)
    {
        string url = args.Length > 0 ? args[0] : "http://localhost:8080/tfs";
        MakeServer(url);
        var creator = new TFSItemCreator();
        // A null result from OpenServer is how a failed login is told apart from a connection
        // here.
        Console.WriteLine("Wrong password: " + (creator.OpenServer(url, "CORP", "alice", "wrong") == null ? "null" : "connected"));
        TFSServer server = creator.OpenServer(url, "CORP", "alice", "secret");
        Console.WriteLine("Connected: " + (server != null));

        // Lists the projects made by MakeServer, Shop and Warehouse, with their item-type counts.
        for (int i = 0; i < server.Projects.Count; i++)
            Console.WriteLine("Project " + server.Projects[i].Name + ", item types: " + server.Projects[i].ItemTypes.Count);
        TFSItemType bug = server.OpenProject("Shop").OpenItemType("Bug");
        for (int i = 0; i < bug.Fields.Count; i++)
        {
            TFSFiedlDefinition f = bug.Fields[i];
            // PossibleItems is null for a field without a value list. CRLFList joins the values
            // with CRLF, which is replaced so each field prints on one line.
            Console.WriteLine("Field " + f.Name + " (" + f.Type + ", " + f.ReferenceName + ")" + (f.PossibleItems != null ? ": " + f.PossibleItems.CRLFList.Replace("\r\n", " / ") : ""));
        }

        TFSItem item = bug.CreateNewItem();
        item.Fields.GetByName("Title").CurrentValue = "Checkout fails";
        TFSField priority = item.Fields.GetByTypeName("Microsoft.VSTS.Common.Priority");
        // The value 5 is not among the values 1, 2 and 3 given to the Priority definition. The
        // lines that follow show how Valid and Save respond to a value outside that list.
        priority.CurrentValue = "5";
        Console.WriteLine("Priority 5 valid: " + priority.Valid + ", editable: " + priority.Editable + ", fixed list: " + priority.FixedList + ", values: " + priority.PossibleValues.Count);
        Console.WriteLine("Saved with priority 5: " + item.Save());
        // Priority is set back to a listed value before the second save.
        priority.CurrentValue = "1";
        item.Fields.GetByName("Description").CurrentValue = "The pay button does nothing.";
        string file = Path.Combine(Path.GetTempPath(), "checkout.log");
        File.WriteAllText(file, "error 500 at /pay");
        // The attachment's file is written to the temp folder first, so Add gets a path that
        // exists.
        TFSAttachment added = item.Attachments.Add(file, "server log");
        Console.WriteLine("Saved: " + item.Save() + ", id " + item.Id);
        Console.WriteLine("Attachment " + added.Name + " (" + added.Comment + ") at " + added.URI);
        Console.WriteLine("Subject: " + item.Subject + "; Description: " + item.Description);
        Console.WriteLine("Form: " + item.Form);

        TFSItem second = bug.CreateNewItem();
        second.Fields.GetByName("Title").CurrentValue = "Typo on the cart page";
        second.Fields.GetByName("Priority").CurrentValue = "3";
        second.Save();
        // Changing the state to Resolved and saving gives the history queries below a state change
        // to find.
        item.Fields.GetByName("State").CurrentValue = "Resolved";
        item.Save();
        // item.Id is read after the item was saved, and is then used to look the item up again
        // among the type's items.
        Console.WriteLine("Bugs: " + bug.Items.Count + ", item " + item.Id + ": " + bug.Items.GetItemById(item.Id).Subject);
        // The window runs from one hour before now to one hour after. It covers the Resolved save
        // just made. The CRLF-separated id list is flattened onto one line.
        Console.WriteLine("Resolved in the last hour: " + bug.GetIdsForItemsByHistory(DateTime.Now.AddHours(-1), DateTime.Now.AddHours(1), "Resolved").Replace("\r\n", " "));
        // This window ends a day before now, before any save made in this run.
        Console.WriteLine("Resolved yesterday: [" + bug.GetIdsForItemsByHistory(DateTime.Now.AddDays(-2), DateTime.Now.AddDays(-1), "Resolved") + "]");
    }
}
