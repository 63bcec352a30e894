/*
 * Drives the dealer and client screens against a fresh database per test and checks what ends up
 * in the tables. Text goes into dialogs through their named EditPanels, and click handlers are
 * invoked directly. Modal dialogs are caught with UITests.OnModal, which closes them with Cancel,
 * and message boxes are collected with UITests.DismissingMessageBoxes. Each test then reads the
 * Dealer, Client, ClientAccounts and Accounts tables back through their Execution classes.
 * AfterASearchThatShrinksTheList is shared by the SHLB and KHLB tests, and ClientOwing seeds a
 * client whose payables come from an account row.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Veltalix.UI;
using Veltalix.UI.Table;
using Veltalix.UI.Tiles.Client;
using Veltalix.UI.Tiles.Dealer;
using Xunit;

public class ClientDealerTests
{
    /// <summary>
    /// Sets an EditPanel's text by control name, the way typing would.
    /// </summary>
    static void Type(object form, string panel, string text)
    {
        ((EditPanel)UITests.Get(form, panel)).Text = text;
    }

    /// <summary>
    /// Loads every dealer row into StructureCollection so a test can count and inspect them.
    /// </summary>
    static Veltalix.Data.Tables.Dealer.ExecutionExp Dealers(string conn)
    {
        var d = new Veltalix.Data.Tables.Dealer.ExecutionExp(conn);
        // Without GetDatas the collection is not filled from the database.
        d.GetDatas();
        return d;
    }

    /// <summary>
    /// A dealer name can be saved once only. A second save with the same name shows one message and
    /// does not close the dialog, and an edit keeps the row's ID and any field the dialog does not
    /// show.
    /// </summary>
    [Fact]
    public void AddDialogAddsADealerRefusesTheSameNameAgainAndEditsInPlace()
    {
        string conn = TestDatabase.NewDatabase();
        var add = new AddDialog { ConnStr = conn };
        Type(add, "editPanel1", "Tea House");
        Type(add, "editPanel5", "13800001111");
        UITests.Call(add, "button3_Click", null, EventArgs.Empty);
        Assert.Equal(DialogResult.OK, add.DialogResult);

        var again = new AddDialog { ConnStr = conn };
        Type(again, "editPanel1", "Tea House");
        // Exactly one message box must appear; the dialog must stay open with a result other than
        // OK.
        Assert.Single(UITests.DismissingMessageBoxes(() => UITests.Call(again, "button3_Click", null, EventArgs.Empty)));
        Assert.NotEqual(DialogResult.OK, again.DialogResult);
        // Assert.Single also proves the refused duplicate wrote no second row.
        long id = Assert.Single(Dealers(conn).StructureCollection).ID;
        // Remarks is set behind the dialog's back, so the later edit can show that fields it does
        // not touch survive.
        using (var x = new Veltalix.Data.Tables.Dealer.ExecutionExp(conn)) { x.GetDataByID(id); x.Structure.Remarks = "pays monthly"; x.UpdateByID(); }

        var edit = new AddDialog { ConnStr = conn };
        // RunAsEdit fills the panels from the stored row, so the phone number typed earlier is
        // read back before it is changed.
        edit.RunAsEdit(id);
        Assert.Equal("13800001111", ((EditPanel)UITests.Get(edit, "editPanel5")).Text);
        Type(edit, "editPanel5", "13900002222");
        UITests.Call(edit, "button3_Click", null, EventArgs.Empty);
        // Still one row with the same ID, so the edit updated in place and did not add.
        var d = Assert.Single(Dealers(conn).StructureCollection);
        Assert.Equal(id, d.ID);
        Assert.Equal("13900002222", d.Tel);
        Assert.Equal("pays monthly", d.Remarks);
    }

    /// <summary>
    /// Dealers are listed in the order they were added, the Payables column is summed (50 + 20 =
    /// 70), and a key search narrows the rows.
    /// </summary>
    [Fact]
    public void SHLBListsTheDealersAndFindsOneByKey()
    {
        string conn = TestDatabase.NewDatabase();
        using (var d = new Veltalix.Data.Tables.Dealer.ExecutionExp(conn))
        {
            d.Structure.Name = "Leaf Co"; d.Structure.Payables = 50; d.Add();
            d.Structure.Name = "Bean Co"; d.Structure.Payables = 20; d.Add();
        }
        // Init loads the grid; without it the grid has no rows.
        var screen = new SHLB { ConnStr = conn };
        screen.Init();
        var grid = (ViewTable)UITests.Get(screen, "viewTable1");
        Assert.Equal(new[] { "Leaf Co", "Bean Co" }, grid.Rows.Select(r => r["Name"].Value));
        Assert.Equal(70, grid.Statistics["Payables"].ValueAsDouble);
        ((ToolStripTextBox)UITests.Get(screen, "txtKey")).Text = "leaf";
        UITests.Call(screen, "LoadData");
        Assert.Equal("Leaf Co", Assert.Single(grid.Rows)["Name"].Value);
    }

    /// <summary>Row 3 chosen, then a search that leaves one row: the button opens nothing until a row is chosen again.</summary>
    static string AfterASearchThatShrinksTheList(UserControl screen, string key, string button, Func<Form, string> shown)
    {
        // The grid holds three rows here; index 2 is the third.
        var grid = (ViewTable)UITests.Get(screen, "viewTable1");
        grid.ItemSelect("Name", 2);
        ((ToolStripTextBox)UITests.Get(screen, "txtKey")).Text = key;
        ((ToolStripButton)UITests.Get(screen, "btnSearch")).PerformClick();
        // The search must leave a single row, so the selection made at index 2 no longer points at
        // a listed row.
        Assert.Single(grid.Rows);
        var opened = new System.Collections.Generic.List<string>();
        Action click = () => ((ToolStripButton)UITests.Get(screen, button)).PerformClick();
        // The callback records the dialog's shown text and cancels it; it runs only if a modal
        // form opens.
        UITests.OnModal(click, f => { opened.Add(shown(f)); f.DialogResult = DialogResult.Cancel; });
        // Empty means the button opened nothing while the old selection was out of range.
        Assert.Empty(opened);
        // Once row 0 is chosen again, the next click must open exactly one dialog, whose text is
        // returned.
        grid.ItemSelect("Name", 0);
        UITests.OnModal(click, f => { opened.Add(shown(f)); f.DialogResult = DialogResult.Cancel; });
        return Assert.Single(opened);
    }

    /// <summary>
    /// With Ash, Birch and Cedar listed, searching "birch" leaves one row; editing then opens only
    /// after that row is chosen, showing its name.
    /// </summary>
    [Fact]
    public void SHLBsEditAfterASearchOpensOnlyARowChosenSince()
    {
        string conn = TestDatabase.NewDatabase();
        using (var d = new Veltalix.Data.Tables.Dealer.ExecutionExp(conn))
            foreach (string name in new[] { "Ash Co", "Birch Co", "Cedar Co" }) { d.Structure.Name = name; d.Add(); }
        var screen = new SHLB { ConnStr = conn };
        screen.Init();
        Assert.Equal("Birch Co", AfterASearchThatShrinksTheList(screen, "birch", "btnEdit", f => ((EditPanel)UITests.Get(f, "editPanel1")).Text));
    }

    [Fact]
    public void KHLBsSettleAfterASearchOpensOnlyARowChosenSince()
    {
        string conn = TestDatabase.NewDatabase();
        // Each client is seeded owing 5, so every one of them appears in the KHLB list.
        foreach (string name in new[] { "Li", "Sun", "Zhao" }) ClientOwing(conn, name, 5);
        var screen = new KHLB { ConnStr = conn };
        screen.Init();
        // label2 of the dialog opened by btnSettle shows the chosen client's name.
        Assert.Equal("Sun", AfterASearchThatShrinksTheList(screen, "sun", "btnSettle", f => ((Label)UITests.Get(f, "label2")).Text));
    }

    /// <summary>
    /// Adds a client, then an account row holding what the client owes, then has the client's
    /// Payables recomputed from its account rows. Returns the new client's ID.
    /// </summary>
    static long ClientOwing(string conn, string name, double owed)
    {
        using (var c = new Veltalix.Data.Tables.Client.ExecutionExp(conn))
        using (var a = new Veltalix.Data.Tables.ClientAccounts.Execution(conn))
        {
            // Add does not fill in the new ID, so the row is read back by name to get it.
            c.Structure.Name = name; c.Add(); c.GetDataByName(name);
            // The account row is tied to the client through ClientID.
            a.Structure.ClientID = c.Structure.ID; a.Structure.Payables = owed; a.Add();
            // Without the recalculation the client's own Payables would not show the amount owed.
            c.PayablesRecalculatedByID(c.Structure.ID);
            return c.Structure.ID;
        }
    }

    /// <summary>
    /// Wang owes 100. A write-off of 10 and a payment of 30 leave 60. Submitting with an empty
    /// summary shows one message and saves nothing. Once a summary is given, the test expects two
    /// new account rows and one income row of 30 in Accounts.
    /// </summary>
    [Fact]
    public void StockDialogBooksAWriteOffAndAPaymentAndRefusesAnEmptySummary()
    {
        string conn = TestDatabase.NewDatabase();
        long id = ClientOwing(conn, "Wang", 100);
        var dialog = new StockDialog { ConnStr = conn };
        // Init loads the client's current balance of 100, which the later panels work from.
        dialog.Init(id);
        Type(dialog, "editPanel3", "10");
        Type(dialog, "editPanel4", "30");
        // editPanel1 is computed as 100 − 10 − 30 = 60 as the other two panels change.
        Assert.Equal("60", ((EditPanel)UITests.Get(dialog, "editPanel1")).Text);
        // Refused because editPanel2, the summary, is still empty.
        Assert.Single(UITests.DismissingMessageBoxes(() => UITests.Call(dialog, "button1_Click", null, EventArgs.Empty)));
        Type(dialog, "editPanel2", "year end");
        UITests.Call(dialog, "button1_Click", null, EventArgs.Empty);
        Assert.Equal(DialogResult.OK, dialog.DialogResult);
        using (var a = new Veltalix.Data.Tables.ClientAccounts.Execution(conn))
        {
            a.GetDatas();
            // The first row, with an empty summary, is the 100 seeded by ClientOwing. The
            // write-off row carries a fixed summary, and the payment row carries the text typed
            // into editPanel2.
            Assert.Equal(new[] { "", "账目减免", "year end" }, a.StructureCollection.Select(x => x.Summary));
        }
        using (var a = new Veltalix.Data.Tables.Accounts.Execution(conn))
        {
            a.GetDatas();
            var income = Assert.Single(a.StructureCollection);
            // Only the payment is booked as income; the write-off adds no income row.
            Assert.Equal(30, income.Income);
            Assert.Equal("应收账款", income.Category);
        }
        using (var c = new Veltalix.Data.Tables.Client.ExecutionExp(conn))
        {
            c.GetDataByID(id);
            // The client's stored Payables now match the 60 the dialog showed.
            Assert.Equal(60, c.Structure.Payables);
        }
    }

    /// <summary>
    /// Settle must open the dialog for the chosen row. The row is found by name, so the grid's sort
    /// order does not matter.
    /// </summary>
    [Fact]
    public void TheClientListsSettleOpensStockDialogForTheSelectedClient()
    {
        string conn = TestDatabase.NewDatabase();
        ClientOwing(conn, "Li", 5);
        ClientOwing(conn, "Zhao", 8);
        var screen = new KHLB { ConnStr = conn };
        screen.Init();
        var grid = (ViewTable)UITests.Get(screen, "viewTable1");
        // Locates Zhao's row index in the grid, then selects it.
        grid.ItemSelect("Name", grid.Rows.Select(r => r["Name"].Value).ToList().IndexOf("Zhao"));
        string shown = null;
        // The dialog is read and cancelled, so nothing is booked.
        UITests.OnModal(() => UITests.Call(screen, "btnSettle_Click", null, EventArgs.Empty),
            f => { shown = ((Label)UITests.Get(f, "label2")).Text; f.DialogResult = DialogResult.Cancel; });
        Assert.Equal("Zhao", shown);
    }
}
