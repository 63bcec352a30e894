/*
 * Tests the account ledger screens against a fresh test database holding four rows: one last
 * month, one on this month's first day, one yesterday and one today. Each screen is built by
 * reflection, which sets ConnStr and calls Init, and its grid is found by field name. AssertLedger
 * checks that a screen shows a carry-forward row whose Rest sums every row dated before the
 * screen's range. The rows in range follow, each Rest adding that row's amount. The other tests
 * drive JRZM's toolbar handlers by name and edit cells through the grid's edit box, and one prints
 * a ledger page into a bitmap to look for ink.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using Veltalix.UI.Table;
using Veltalix.UI.Tiles.Accounts;
using Xunit;

public class AccountsTests
{
    static readonly DateTime Today = DateTime.Now.Date;

    /// <summary>A fresh database holding rows of last month, this month, yesterday and today.</summary>
    static string Ledger(out List<Tuple<string, string, double>> rows)
    {
        string conn = TestDatabase.NewDatabase();
        rows = new List<Tuple<string, string, double>>
        {
            Tuple.Create(Today.AddMonths(-1).ToString("yyyy-MM") + "-15", "last month", 100.0),
            Tuple.Create(Today.ToString("yyyy-MM") + "-01", "month start", 15.0),
            Tuple.Create(Today.AddDays(-1).ToString("yyyy-MM-dd"), "yesterday", 7.0),
            Tuple.Create(Today.ToString("yyyy-MM-dd"), "today", -2.5),
        };
        using (var a = new Veltalix.Data.Tables.Accounts.Execution(conn))
            foreach (var r in rows)
            {
                a.Structure.Date = r.Item1; a.Structure.Summary = r.Item2; a.Structure.Category = "主营业务收入";
                // A positive amount becomes Income and a negative one becomes Outlay, so -2.5 is
                // stored as Outlay 2.5 with Income 0.
                a.Structure.Income = Math.Max(r.Item3, 0); a.Structure.Outlay = Math.Max(-r.Item3, 0);
                a.Add();
            }
        return conn;
    }

    static T Screen<T>(string conn) where T : UserControl, new()
    {
        var screen = new T();
        // A screen type without ConnStr or Init gets a null member here and fails with
        // NullReferenceException.
        typeof(T).GetProperty("ConnStr").SetValue(screen, conn);
        typeof(T).GetMethod("Init").Invoke(screen, null);
        return screen;
    }

    static Table Grid(object screen)
    {
        // The grid field is named either dataTable1 or viewTable1, and the first non-null one is
        // used.
        return (Table)(UITests.Get(screen, "dataTable1") ?? UITests.Get(screen, "viewTable1"));
    }

    static void AssertLedger(Table grid, List<Tuple<string, string, double>> all, string from, Func<string, bool> inside)
    {
        // Dates are yyyy-MM-dd strings, so ordinal order is date order. For the today screen on a
        // day other than the 1st: 100 + 15 + 7 = 122 is carried forward, and today's -2.5 brings
        // Rest to 119.5.
        double rest = all.Where(r => string.CompareOrdinal(r.Item1, from) < 0).Sum(r => r.Item3);
        Assert.Equal("前期结转", grid.Rows[0]["Summary"].Value);
        Assert.Equal(rest, grid.Rows[0]["Rest"].ValueAsDouble, 6);
        var mine = all.Where(r => inside(r.Item1)).ToList();
        Assert.Equal(mine.Count + 1, grid.Rows.Count);
        for (int i = 0; i < mine.Count; i++)
        {
            rest += mine[i].Item3;
            Assert.Equal(mine[i].Item2, grid.Rows[i + 1]["Summary"].Value);
            Assert.Equal(rest, grid.Rows[i + 1]["Rest"].ValueAsDouble, 6);
        }
    }

    [Fact]
    public void TheFourLedgersListTheirRowsAfterTheCarryForwardWithTheRunningBalance()
    {
        List<Tuple<string, string, double>> rows;
        string conn = Ledger(out rows);
        string today = Today.ToString("yyyy-MM-dd"), yesterday = Today.AddDays(-1).ToString("yyyy-MM-dd");
        string month = Today.ToString("yyyy-MM"), lastMonth = Today.AddMonths(-1).ToString("yyyy-MM");
        AssertLedger(Grid(Screen<JRZM>(conn)), rows, today, d => d == today);
        AssertLedger(Grid(Screen<ZRLSZ>(conn)), rows, yesterday, d => d == yesterday);
        AssertLedger(Grid(Screen<BYLSZ>(conn)), rows, month + "-01", d => d.StartsWith(month));
        AssertLedger(Grid(Screen<SYLSZ>(conn)), rows, lastMonth + "-01", d => d.StartsWith(lastMonth));
    }

    static void Edit(DataTable grid, string column, int row, string text)
    {
        grid.ItemSelect(column, row);
        grid.EditBox.Text = text;
    }

    [Fact]
    public void JRZMSavesNewRowsRefusesToDeleteASavedOneAndDeletesAnUnsavedOne()
    {
        List<Tuple<string, string, double>> rows;
        string conn = Ledger(out rows);
        var screen = Screen<JRZM>(conn);
        var grid = (DataTable)Grid(screen);
        UITests.Call(screen, "toolStripButton1_Click", null, EventArgs.Empty);   // 编辑
        // Edit mode is expected to leave a blank row last, and that is where the first new entry
        // goes.
        int first = grid.Rows.Count - 1;
        Edit(grid, "Category", first, "主营业务收入");
        Edit(grid, "Summary", first, "cash sale");
        Edit(grid, "Income", first, "30");
        UITests.Call(screen, "toolStripButton2_Click", null, EventArgs.Empty);   // 添加
        Edit(grid, "Category", first + 1, "主营业务成本");
        Edit(grid, "Summary", first + 1, "stock bought");
        Edit(grid, "Outlay", first + 1, "12.5");
        UITests.Call(screen, "toolStripButton5_Click", null, EventArgs.Empty);   // 保存
        // Reads back through a separate data object, so the save is checked in the database and
        // not only in the grid.
        using (var a = new Veltalix.Data.Tables.Accounts.ExecutionExp(conn))
        {
            a.GetDatasByDate(Today.ToString("yyyy-MM-dd"));
            Assert.Equal(new[] { "today", "cash sale", "stock bought" }, a.StructureCollection.Select(x => x.Summary));
            Assert.Equal(12.5, a.StructureCollection[2].Outlay);
        }
        int saved = grid.Rows.Count;
        // Row 1 is the first saved row after the carry-forward; deleting it is expected to show
        // one message box and leave the count unchanged.
        grid.ItemSelect("Summary", 1);
        var shown = UITests.DismissingMessageBoxes(() => UITests.Call(screen, "toolStripButton3_Click", null, EventArgs.Empty));
        Assert.Single(shown);
        Assert.Equal(saved, grid.Rows.Count);
        grid.ItemSelect("Summary", grid.Rows.Count - 1);
        // The last row is unsaved, with an empty ID, and the second delete runs without
        // DismissingMessageBoxes, so it must remove the row without a message.
        Assert.Equal("", grid.Rows[grid.Rows.Count - 1]["ID"].Value);
        UITests.Call(screen, "toolStripButton3_Click", null, EventArgs.Empty);
        Assert.Equal(saved - 1, grid.Rows.Count);
    }

    [Fact]
    public void JRZMsTotalsAreThoseOfTheListedRowsOnAStartAndAfterDone()
    {
        List<Tuple<string, string, double>> rows;
        var screen = Screen<JRZM>(Ledger(out rows));
        var grid = (DataTable)Grid(screen);
        // Today's only seeded row is -2.5, stored as Outlay, so Outlay starts at 2.5.
        Assert.Equal(2.5, grid.Statistics["Outlay"].ValueAsDouble);
        UITests.Call(screen, "toolStripButton1_Click", null, EventArgs.Empty);   // 编辑
        Edit(grid, "Income", grid.Rows.Count - 1, "5");                          // no category: not saved
        UITests.DismissingMessageBoxes(() => UITests.Call(screen, "toolStripButton8_Click", null, EventArgs.Empty));   // 完成
        // Only the carry-forward and today's row remain, because the row without a category is
        // dropped, and the totals stay unchanged.
        Assert.Equal(2, grid.Rows.Count);
        Assert.Equal(0, grid.Statistics["Income"].ValueAsDouble);
        Assert.Equal(2.5, grid.Statistics["Outlay"].ValueAsDouble);
    }

    [Fact]
    public void JRZMOffersTheCategoriesOfAccountsCategory()
    {
        List<Tuple<string, string, double>> rows;
        var screen = Screen<JRZM>(Ledger(out rows));
        var grid = (DataTable)Grid(screen);
        UITests.Call(screen, "toolStripButton1_Click", null, EventArgs.Empty);
        grid.ItemSelect("Category", grid.Rows.Count - 1);
        Assert.Equal(new[] { "主营业务收入", "主营业务成本", "应收账款" }, grid.SelectList.Items.Cast<string>());
    }

    [Fact]
    public void ALedgerPrintsItsRowsAcrossTheTablesWidth()
    {
        List<Tuple<string, string, double>> rows;
        var screen = Screen<BYLSZ>(Ledger(out rows));
        var grid = Grid(screen);
        using (var bmp = new Bitmap(1200, 1100))
        using (var g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.White);
            UITests.Call(screen, "pDoc_BeginPrint", null, new PrintEventArgs());
            var e = new PrintPageEventArgs(g, new Rectangle(0, 0, 1200, 1100), new Rectangle(0, 0, 1200, 1100), new PageSettings());
            UITests.Call(screen, "pDoc_PrintPage", null, e);
            // Midway down the first row under the headings, with 120 pixels taken to lie above
            // them.
            int y = 60 + 60 + grid.HeadsHeight + grid.UnitHeight / 2;
            // Counts dark pixels on a white page across the table's width, one row lower.
            int inked = Enumerable.Range(20, grid.ColumnsWidth).Count(x => bmp.GetPixel(x, y + grid.UnitHeight).R < 128);
            Assert.True(grid.ColumnsWidth > 600);
            Assert.True(inked > 20, "ink in the second printed row: " + inked);
            // Ink in the right half of the first row shows the print spans the table's width.
            Assert.True(Enumerable.Range(20 + grid.ColumnsWidth / 2, grid.ColumnsWidth / 2).Any(x => bmp.GetPixel(x, y).R < 128));
        }
    }
}
