/*
 * Exercises the NORSABEX work item wrappers against an example server built by
 * WorkItemsExample.MakeServer. The constructor creates a server, logs in and opens the Bug type of
 * project Shop. NewBug fills Title and Priority on an unsaved item. Tests then save items and
 * browse items, fields, attachments and history through the same bug type.
 */
using System;
using System.IO;
using NORSABEX;
using Xunit;

public class WorkItemWrapperTests
{
    /// <summary>
    /// xUnit builds a new instance for each test, so the Guid suffix gives every test its own
    /// server. That is why the ids checked in each test start at 1.
    /// </summary>
    readonly string url = "http://localhost:8080/tfs" + Guid.NewGuid().ToString("N");
    readonly TFSItemType bug;

    public WorkItemWrapperTests()
    {
        WorkItemsExample.MakeServer(url);
        bug = new TFSItemCreator().OpenServer(url, "CORP", "alice", "secret").OpenProject("Shop").OpenItemType("Bug");
    }

    TFSItem NewBug(string title, string priority)
    {
        TFSItem item = bug.CreateNewItem();
        item.Fields.GetByName("Title").CurrentValue = title;
        item.Fields.GetByName("Priority").CurrentValue = priority;
        return item;
    }

    [Fact]
    public void WrongLoginOrServerGivesNull()
    {
        var creator = new TFSItemCreator();
        // Null comes back for a wrong password, an unknown server URL and an unknown project name
        // alike.
        Assert.Null(creator.OpenServer(url, "CORP", "alice", "wrong"));
        Assert.Null(creator.OpenServer("http://localhost:8080/nothing", "CORP", "alice", "secret"));
        Assert.Null(creator.OpenServer(url, "CORP", "alice", "secret").OpenProject("Nope"));
    }

    [Fact]
    public void ProjectsTypesAndFieldDefinitionsAreBrowsed()
    {
        TFSProjects projects = new TFSItemCreator().OpenServer(url, "CORP", "alice", "secret").Projects;
        Assert.Equal(2, projects.Count);
        Assert.Equal("Warehouse", projects[1].Name);
        // Index 2 is past the two projects, and the indexer returns null instead of throwing.
        Assert.Null(projects[2]);
        Assert.Equal("Task", projects[1].ItemTypes[0].Name);
        TFSFiedlDefinition priority = bug.Fields[7];
        Assert.Equal("Priority", priority.Name);
        Assert.Equal("Integer", priority.Type);
        Assert.Equal("Microsoft.VSTS.Common.Priority", priority.ReferenceName);
        // CRLFList joins the possible items with \r\n: 1, 2, 3 becomes "1\r\n2\r\n3".
        Assert.Equal("1\r\n2\r\n3", priority.PossibleItems.CRLFList);
        Assert.Null(bug.Fields[1].PossibleItems);
    }

    [Fact]
    public void InvalidItemIsNotSavedAndValidOneGetsAnId()
    {
        // Priority "5" is outside the fixed list 1 to 3, so the field is invalid. Save refuses the
        // item and leaves its id at "0".
        TFSItem item = NewBug("Checkout fails", "5");
        TFSField priority = item.Fields.GetByTypeName("Microsoft.VSTS.Common.Priority");
        Assert.False(priority.Valid);
        Assert.True(priority.FixedList);
        Assert.Equal("2", priority.PossibleValues[1]);
        Assert.False(item.Fields.GetByName("ID").Editable);
        Assert.False(item.Save());
        Assert.Equal("0", item.Id);
        priority.CurrentValue = "1";
        // Once the priority is in the list, the save succeeds, the first item on this server gets
        // id "1", and InitialValue takes on the saved value.
        Assert.True(item.Save());
        Assert.Equal("1", item.Id);
        Assert.Equal("1", priority.InitialValue);
        Assert.Equal("Active", item.Fields.GetByName("State").CurrentValue);
    }

    [Fact]
    public void ItemsOfATypeAreListedAndFoundById()
    {
        // Ids are given in save order, so "Second" gets id 2 and id 3 does not exist.
        NewBug("First", "1").Save();
        NewBug("Second", "2").Save();
        TFSItems items = bug.Items;
        Assert.Equal(2, items.Count);
        Assert.Equal("Second", items.GetItemById("2").Subject);
        Assert.Null(items.GetItemById("3"));
    }

    [Fact]
    public void AttachmentIsUploadedOnSave()
    {
        TFSItem item = NewBug("With log", "2");
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
        File.WriteAllText(file, "error 500");
        // Adding a path that does not exist gives null and no attachment.
        Assert.Null(item.Attachments.Add(file + ".missing", "none"));
        TFSAttachment attachment = item.Attachments.Add(file, "server log");
        // The URI stays null until Save uploads the file. After that it has the form server URL +
        // /Attachments/1/ + file name.
        Assert.Null(attachment.URI);
        Assert.True(item.Save());
        Assert.Equal(Path.GetFileName(file), item.Attachments[0].Name);
        Assert.Equal("server log", attachment.Comment);
        Assert.Equal(url + "/Attachments/1/" + Path.GetFileName(file), attachment.URI);
    }

    [Fact]
    public void SubjectDescriptionAndFormAreRead()
    {
        TFSItem item = NewBug("Checkout fails", "1");
        item.Fields.GetByName("Description").CurrentValue = "The pay button does nothing.";
        item.Save();
        // The item is read back through a new Items list by id, so the values come from the saved
        // item and not from the item object that was edited.
        TFSItem read = bug.Items.GetItemById(item.Id);
        Assert.Equal("Checkout fails", read.Subject);
        Assert.Equal("The pay button does nothing.", read.Description);
        Assert.Contains("<Control FieldName=\"Microsoft.VSTS.Common.Priority\" Label=\"Priority\" />", read.Form);
    }

    [Fact]
    public void HistoryGivesTheItemsThatEnteredTheStateInTheRange()
    {
        TFSItem resolved = NewBug("Resolved one", "1");
        resolved.Save();
        NewBug("Still active", "2").Save();
        resolved.Fields.GetByName("State").CurrentValue = "Resolved";
        resolved.Save();
        // Ids are returned each followed by \r\n, so item 1 alone gives "1\r\n". A range in the
        // past, or a state never entered, gives "".
        Assert.Equal("1\r\n", bug.GetIdsForItemsByHistory(DateTime.Now.AddHours(-1), DateTime.Now.AddHours(1), "Resolved"));
        Assert.Equal("", bug.GetIdsForItemsByHistory(DateTime.Now.AddDays(-2), DateTime.Now.AddDays(-1), "Resolved"));
        Assert.Equal("", bug.GetIdsForItemsByHistory(DateTime.Now.AddHours(-1), DateTime.Now.AddHours(1), "Closed"));
        // Closed after the range ends: it still entered Resolved within it.
        DateTime to = DateTime.Now;
        // The pause of over a second puts the Closed change clearly after the captured end time
        // to.
        System.Threading.Thread.Sleep(1100);
        resolved.Fields.GetByName("State").CurrentValue = "Closed";
        resolved.Save();
        Assert.Equal("1\r\n", bug.GetIdsForItemsByHistory(to.AddHours(-1), to, "Resolved"));
    }
}
