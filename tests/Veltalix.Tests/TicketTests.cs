/*
 * Drives the ticket screens the way a user would, by typing into cells of their grid, filling the
 * header and clicking toolbar buttons. The tests then check what each ticket books: its list and
 * line rows, stock, client or dealer payables, and Accounts. TicketBase's private controls are
 * reached by reflection through Part. Each test seeds products with AddProduct and reads them back
 * by name with ProductNamed. The tests also cover code numbering, history reopening and
 * pinyin-initial lookup.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Veltalix.UI.Table;
using Veltalix.UI.Ticket;
using Veltalix.UI.Tiles.Purchase;
using Veltalix.UI.Tiles.Ticket;
using Xunit;

public class TicketTests
{
    /// <summary>
    /// Reads a private instance field declared on TicketBase, whichever subclass t is.
    /// </summary>
    static T Part<T>(TicketBase t, string name)
    {
        // Looked up on TicketBase, not on t's own type, because the fields are declared on the
        // base class.
        return (T)typeof(TicketBase).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(t);
    }

    /// <summary>
    /// Creates a ticket on the given database and runs Init, which fills its code and grid.
    /// </summary>
    static T NewTicket<T>(string conn) where T : TicketBase, new()
    {
        var t = new T { ConnStr = conn };
        t.Init();
        return t;
    }

    /// <summary>Types into a cell of the ticket's grid, as the user does; the next selection keeps it.</summary>
    static void Type(TicketBase t, string column, int row, string text)
    {
        // DataTable is the ticket's entry grid.
        var grid = Part<DataTable>(t, "DataTable");
        // Selecting the cell moves the edit box onto it; the typed text stays in the box until the
        // next selection.
        grid.ItemSelect(column, row);
        grid.EditBox.Text = text;
    }

    /// <summary>
    /// Fills client name and cash. The phone field always gets "555".
    /// </summary>
    static void Header(TicketBase t, string client, string cash)
    {
        Part<TextBox>(t, "txtClientName").Text = client;
        Part<TextBox>(t, "txtClientTel").Text = "555";
        Part<TextBox>(t, "txtCash").Text = cash;
    }

    /// <summary>
    /// PerformClick runs the button's Click handlers as a real click would.
    /// </summary>
    static void Click(TicketBase t, string button)
    {
        Part<ToolStripButton>(t, button).PerformClick();
    }

    /// <summary>
    /// The ticket's code as shown in its header box.
    /// </summary>
    static string Code(TicketBase t)
    {
        return Part<TextBox>(t, "txtTicketNumber").Text;
    }

    /// <summary>
    /// Adds a product with Belong 1 and unit "box", then reads it back by name to get the ID the
    /// database assigned.
    /// </summary>
    static long AddProduct(string conn, string name, double price, double purchasePrice)
    {
        using (var p = new Veltalix.Data.Tables.Product.ExecutionExp(conn))
        {
            p.Structure.Name = name; p.Structure.Belong = 1; p.Structure.Price = price; p.Structure.PurchasePrice = purchasePrice; p.Structure.Unit = "box";
            p.Add();
            p.GetDataByName(name);
            return p.Structure.ID;
        }
    }

    /// <summary>
    /// Reads a product by name; its values are as stored at the time of the call.
    /// </summary>
    static Veltalix.Data.Tables.Product.Structure ProductNamed(string conn, string name)
    {
        using (var p = new Veltalix.Data.Tables.Product.ExecutionExp(conn)) { p.GetDataByName(name); return p.Structure; }
    }

    /// <summary>
    /// Two lines are sold: 2 × 25 = 50 of Green Tea and 1 × 12.5 for a new product Cake, 62.5 in
    /// all, with 60 paid. Submitting is expected to create the client owing 2.5 and the Cake
    /// product at 12.5. Stock falls by each amount, the line totals are stored, 60 is booked as
    /// income, and the grid locks.
    /// </summary>
    [Fact]
    public void SubmittingASalesTicketBooksEverythingAndRecalculates()
    {
        string conn = TestDatabase.NewDatabase();
        long tea = AddProduct(conn, "Green Tea", 25, 15);
        var t = NewTicket<PTTicket>(conn);
        // "New Client" does not exist yet, so submitting has to create it.
        Header(t, "New Client", "60");
        Type(t, "ProductName", 0, "Green Tea");
        Type(t, "Amount", 0, "2");
        Type(t, "Price", 0, "25");
        Enter(t);   // past the last row: a new line, at its name
        // After Enter the edit box sits on the new row's name cell, so "Cake" is written there
        // without a selection.
        Part<DataTable>(t, "DataTable").EditBox.Text = "Cake";
        Type(t, "Amount", 1, "1");
        Type(t, "Price", 1, "12.5");
        // Selecting nothing after the Price cell, so the submit itself must take the text still in
        // the edit box.
        Click(t, "toolSubmit");

        string code = Code(t);
        using (var c = new Veltalix.Data.Tables.Client.ExecutionExp(conn))
        {
            Assert.True(c.GetDataByName("New Client"));
            // 62.5 owed minus 60 paid leaves 2.5 owed.
            Assert.Equal(50 + 12.5 - 60, c.Structure.Payables, 6);
            using (var l = new Veltalix.Data.Tables.SellList.ExecutionExp(conn))
            {
                Assert.True(l.GetDataByCode(code));
                Assert.Equal("已提交", l.Structure.Status);
                Assert.Equal(c.Structure.ID, (long)l.Structure.ClientID);
                // TotalFinal is the sum of the line totals, 50 + 12.5.
                Assert.Equal(62.5, l.Structure.TotalFinal);
            }
        }
        var cake = ProductNamed(conn, "Cake");
        Assert.Equal(12.5, cake.Price);
        // Cake had no stock, so selling one leaves −1.
        Assert.Equal(-1, cake.Stock);
        // Stock may go negative: 0 − 2.
        Assert.Equal(-2, ProductNamed(conn, "Green Tea").Stock);
        using (var s = new Veltalix.Data.Tables.Sell.ExecutionExp(conn))
        {
            s.GetDatasByCode(code);
            Assert.Equal(new[] { "Green Tea", "Cake" }, s.StructureCollection.Select(x => x.ProductName));
            Assert.Equal(new[] { 50.0, 12.5 }, s.StructureCollection.Select(x => x.Total));
        }
        using (var a = new Veltalix.Data.Tables.Accounts.Execution(conn))
        {
            a.GetDatas();
            var income = Assert.Single(a.StructureCollection);
            Assert.Equal(60, income.Income);
            Assert.Equal("主营业务收入", income.Category);
        }
        // Once submitted, the grid cannot be edited.
        Assert.True(Part<DataTable>(t, "DataTable").ReadOnly);
    }

    /// <summary>Enter in the grid's edit box, as the keyboard gives it.</summary>
    static void Enter(TicketBase t)
    {
        // Takes the edit box as the grid holds it now.
        var box = Part<DataTable>(t, "DataTable").EditBox;
        // OnKeyDown is protected on Control, so it is invoked by reflection to deliver Enter the
        // way the keyboard would.
        typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(box, new object[] { new KeyEventArgs(Keys.Enter) });
    }

    /// <summary>
    /// Saving twice must replace the ticket's lines, not add to them. The saved ticket must also
    /// reopen from History in a new ticket with the same code, lines and total.
    /// </summary>
    [Fact]
    public void SavingTwiceKeepsOneSetOfLinesAndReopeningShowsThem()
    {
        string conn = TestDatabase.NewDatabase();
        AddProduct(conn, "Green Tea", 25, 15);
        var t = NewTicket<PTTicket>(conn);
        Type(t, "ProductName", 0, "Green Tea");
        Type(t, "Amount", 0, "3");
        Click(t, "toolSave");
        // The second save of the same ticket must not duplicate its line.
        Click(t, "toolSave");
        string code = Code(t);
        using (var s = new Veltalix.Data.Tables.Sell.ExecutionExp(conn))
        {
            s.GetDatasByCode(code);
            Assert.Single(s.StructureCollection);
        }

        var other = NewTicket<PTTicket>(conn);
        // The code is already used, so a new ticket gets another.
        Assert.NotEqual(code, Code(other));
        UITests.OnModal(() => Click(other, "toolHistory"), f =>
        {
            var list = f.Controls.OfType<ViewTable>().Single();
            // The History list is searched by code, since other rows may come first.
            list.ItemSelect(0, list.Rows.Select(r => r["Code"].Value).ToList().IndexOf(code));
            f.DialogResult = DialogResult.OK;
        });
        var grid = Part<DataTable>(other, "DataTable");
        Assert.Equal(code, Code(other));
        Assert.Equal("Green Tea", grid.Rows[0]["ProductName"].Value);
        Assert.Equal(3, grid.Rows[0]["Amount"].ValueAsDouble);
        // No price was typed, so the line took Green Tea's price of 25: 3 × 25 = 75.00.
        Assert.Equal("75.00", Part<TextBox>(other, "txtTotal").Text);
    }

    /// <summary>
    /// History lists only saved tickets. Neither New nor reopening through History leaves the
    /// client list showing.
    /// </summary>
    [Fact]
    public void HistoryListsJustTheTicketsAndNeitherNewNorReopenLeavesTheClientListOpen()
    {
        string conn = TestDatabase.NewDatabase();
        var t = NewTicket<PTTicket>(conn);
        Header(t, "Zhang", "");
        Click(t, "toolSave");
        string code = Code(t);
        var clients = Part<DataTableView>(t, "ClientDataTableView");
        Click(t, "toolNew");
        // toolNew clears the header without leaving the client list shown.
        Assert.False(clients.Visible);
        string[] listed = null;
        UITests.OnModal(() => Click(t, "toolHistory"), f =>
        {
            var list = f.Controls.OfType<ViewTable>().Single();
            listed = list.Rows.Select(r => r["Code"].Value).ToArray();
            list.ItemSelect(0, 0);
            f.DialogResult = DialogResult.OK;
        });
        // Only the one saved ticket is listed.
        Assert.Equal(new[] { code }, listed);
        Assert.Equal("Zhang", Part<TextBox>(t, "txtClientName").Text);
        // Loading Zhang's ticket fills the client name but must not open the client list.
        Assert.False(clients.Visible);
    }

    /// <summary>
    /// Two codes for today exist, 001 and 002, so a new THTicket takes 003 as "TH-" + yyyyMMdd +
    /// "-" + three digits.
    /// </summary>
    [Fact]
    public void GetNewCodeSkipsCodesAlreadyInSellList()
    {
        string conn = TestDatabase.NewDatabase();
        string today = DateTime.Now.ToString("yyyyMMdd");
        using (var l = new Veltalix.Data.Tables.SellList.ExecutionExp(conn))
        {
            l.Structure.Code = "TH-" + today + "-001"; l.Add();
            l.Structure.Code = "TH-" + today + "-002"; l.Add();
        }
        // Today's date is read at run time; a test running across midnight could see a different
        // day.
        Assert.Equal("TH-" + today + "-003", Code(NewTicket<THTicket>(conn)));
    }

    /// <summary>
    /// With no price typed, the line takes Green Tea's 25 as a price. The test expects stock to
    /// rise by one and 25 to be booked as an outlay.
    /// </summary>
    [Fact]
    public void AReturnTicketBooksStockInAndAnOutlay()
    {
        string conn = TestDatabase.NewDatabase();
        long tea = AddProduct(conn, "Green Tea", 25, 15);
        var t = NewTicket<THTicket>(conn);
        Header(t, "", "25");
        Type(t, "ProductName", 0, "Green Tea");
        Type(t, "Amount", 0, "1");
        Click(t, "toolSubmit");
        // Stock starts at 0 and rises by the returned amount.
        Assert.Equal(1, ProductNamed(conn, "Green Tea").Stock);
        using (var a = new Veltalix.Data.Tables.Accounts.Execution(conn))
        {
            a.GetDatas();
            // The 25 paid back is booked as outlay.
            Assert.Equal(25, Assert.Single(a.StructureCollection).Outlay);
        }
    }

    /// <summary>
    /// The test expects 10 × 14 = 140 bought with 100 paid to a dealer not yet stored. That should
    /// leave the dealer owing 40 in both its row and one DealerAccounts entry, stock at 10,
    /// purchase price 14, sale price 26 and an outlay of 100.
    /// </summary>
    [Fact]
    public void APurchaseWithANewDealerBooksItsAccountStockInAndThePurchasePrice()
    {
        string conn = TestDatabase.NewDatabase();
        AddProduct(conn, "Green Tea", 25, 15);
        var t = NewTicket<JH>(conn);
        Header(t, "Leaf Co", "100");
        Type(t, "ProductName", 0, "Green Tea");
        Type(t, "Amount", 0, "10");
        Type(t, "Price", 0, "14");
        Type(t, "SellPrice", 0, "26");
        Click(t, "toolSubmit");
        var tea = ProductNamed(conn, "Green Tea");
        // Stock rises from 0 by the 10 bought.
        Assert.Equal(10, tea.Stock);
        Assert.Equal(14, tea.PurchasePrice);
        Assert.Equal(26, tea.Price);
        using (var d = new Veltalix.Data.Tables.Dealer.ExecutionExp(conn))
        {
            Assert.True(d.GetDataByName("Leaf Co"));
            // 140 − 100 = 40 is owed to the dealer.
            Assert.Equal(40, d.Structure.Payables);
            using (var a = new Veltalix.Data.Tables.DealerAccounts.Execution(conn))
            {
                a.GetDatas();
                var entry = Assert.Single(a.StructureCollection);
                Assert.Equal(d.Structure.ID, (long)entry.ClientID);
                Assert.Equal(40, entry.Payables);
            }
        }
        using (var a = new Veltalix.Data.Tables.Accounts.Execution(conn))
        {
            a.GetDatas();
            // Only the 100 actually paid is booked.
            Assert.Equal(100, Assert.Single(a.StructureCollection).Outlay);
        }
        // A line whose sale price is left as it comes keeps the product's own.
        var next = NewTicket<JH>(conn);
        Type(next, "ProductName", 0, "Green Tea");
        Type(next, "Amount", 0, "1");
        Click(next, "toolSave");
        // Green Tea keeps the 26 set on the first ticket.
        Assert.Equal(26, ProductNamed(conn, "Green Tea").Price);
    }

    /// <summary>
    /// The ticket code starts with "JT-", and submitting takes stock down by the returned amount.
    /// </summary>
    [Fact]
    public void APurchaseReturnBooksStockOut()
    {
        string conn = TestDatabase.NewDatabase();
        AddProduct(conn, "Green Tea", 25, 15);
        var t = NewTicket<JHTH>(conn);
        // The code is assigned as soon as Init has run.
        Assert.StartsWith("JT-", Code(t));
        Header(t, "Leaf Co", "15");
        Type(t, "ProductName", 0, "Green Tea");
        Type(t, "Amount", 0, "1");
        Click(t, "toolSubmit");
        // Stock starts at 0, so one returned leaves −1.
        Assert.Equal(-1, ProductNamed(conn, "Green Tea").Stock);
    }

    /// <summary>
    /// Saving a line with an unknown name stores a new product whose Initials are the pinyin
    /// initials of its name. Typing those initials in a later ticket finds it.
    /// </summary>
    [Fact]
    public void ANewProductGetsItsPinyinInitialsAndIsFoundByThem()
    {
        string conn = TestDatabase.NewDatabase();
        var t = NewTicket<PTTicket>(conn);
        Type(t, "ProductName", 0, "中国茶");
        Type(t, "Price", 0, "8");
        Click(t, "toolSave");
        // One capital per character of the three-character name.
        Assert.Equal("ZGC", ProductNamed(conn, "中国茶").Initials);

        var next = NewTicket<PTTicket>(conn);
        // The lookup list opens as the name is typed, with no selection needed; lower-case "zg"
        // matches the start of "ZGC".
        Type(next, "ProductName", 0, "zg");
        var found = Part<DataTable>(next, "DataTable").ViewTable;
        // Only the one product matches, so the list shows a single row.
        Assert.Equal("中国茶", Assert.Single(found.Rows)["Name"].Value);
    }
}
