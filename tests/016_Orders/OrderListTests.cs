/*
 * Exercises OrderList's file round trip and its Modified flag. Orders are added to a fresh list
 * and saved to a unique temporary .tbl file. A second list then loads that file, and its fields
 * are compared with what was written. The second test gives a missing path and then a file holding
 * one incomplete tab-separated line, and expects both loads to fail and leave the list empty.
 */
using System;
using System.IO;
using Orders;
using Xunit;

public class OrderListTests
{
    /// <summary>
    /// Builds an order whose address, dates and card fields are fixed, so only name, product and
    /// quantity vary; the product object comes from ProductDescription's lookup by name.
    /// </summary>
    static Order MakeOrder(string name, string product, int quantity) => new Order
    {
        Name = name, Product = ProductDescription.GetProductDescriptionFromName(product), Quantity = quantity,
        Date = new DateTime(2026, 3, 4), Street = "1 Main St", City = "Springfield", State = "IL", Zip = "62701",
        Card = "Visa", CardNo = "4111-1111", ExpDate = new DateTime(2028, 5, 1)
    };

    [Fact]
    public void SavedOrdersLoadBackAndClearTheModifiedFlag()
    {
        var list = new OrderList();
        // NewList runs before the first check, so a fresh list is expected to report no
        // modification.
        list.NewList();
        Assert.False(list.Modified);
        list.Add(MakeOrder("Ann", "MyMoney", 3));
        list.Add(MakeOrder("Bob", "ScreenSaver", 12));
        Assert.True(list.Modified);
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tbl");
        Assert.True(list.SaveToFile(file));
        Assert.False(list.Modified);

        var loaded = new OrderList();
        Assert.True(loaded.LoadFromFile(file));
        Assert.False(loaded.Modified);
        Assert.Equal(2, loaded.Count);
        Assert.Equal("Bob", loaded[1].Name);
        // Assert.Same requires loading to resolve the product to the very instance the name lookup
        // returns, not merely an equal one.
        Assert.Same(ProductDescription.GetProductDescriptionFromName("ScreenSaver"), loaded[1].Product);
        Assert.Equal(12, loaded[1].Quantity);
        Assert.Equal(new DateTime(2026, 3, 4), loaded[1].Date);
        Assert.Equal("4111-1111", loaded[1].CardNo);
        Assert.Equal(new DateTime(2028, 5, 1), loaded[1].ExpDate);
        // Changing a field of a loaded order is expected to set the list's Modified flag, so edits
        // to items reach the list.
        loaded[0].Quantity = 4;
        Assert.True(loaded.Modified);
    }

    [Fact]
    public void MissingOrShortFileFailsTheLoad()
    {
        var list = new OrderList();
        Assert.False(list.LoadFromFile(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tbl")));
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tbl");
        // The line has only three fields, too few to build a full order.
        File.WriteAllText(file, "Ann\tMyMoney\t3\n");
        Assert.False(list.LoadFromFile(file));
        Assert.Empty(list);
    }
}
