/*
 * Shows one month of entries from the [Accounts] table with a running balance, and offers refresh,
 * Excel export and paged printing. ConnStr must be set before Init, which fixes the month, builds
 * the columns and calls LoadData. LoadData adds a carry-forward row from all earlier entries, then
 * each entry of the month, adding each net amount to Total to fill Rest, and then calls Statistics
 * for the Income and Outlay totals. In printing, pDoc_BeginPrint sets the page count, start time
 * and title, and pDoc_PrintPage then draws one block of rows per call, advancing _PageNow until
 * the last page.
 */
using System;

using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;

using Veltalix.Data;
using Veltalix.Data.Tables;

namespace Veltalix.UI.Tiles.Accounts
{
    public partial class BYLSZ : UserControl
    {
        /// <summary>
        /// Passed to Setting.SetConnStr in Init and to every OleDB query in LoadData, so it must be
        /// assigned before Init runs.
        /// </summary>
        private string _ConnStr = null;
        /// <summary>
        /// Month text in "yyyy-MM" form, null until Init. LoadData appends "%" for a prefix match
        /// and "-01" for the first day of the month, and the print title parses the "-01" form.
        /// </summary>
        private string _Date = null;

        public BYLSZ()
        {
            InitializeComponent();
        }

        public string ConnStr
        {
            get { return (_ConnStr); }
            set { _ConnStr = value; }
        }

        //----------------------------------------------

        public void Init()
        {
            this.BackColor = Color.White;
            this.Dock = DockStyle.Fill;

            //----------------------------------------------

            Setting.SetConnStr(_ConnStr);
            // The month is fixed here, and later refreshes reuse it without reading the clock
            // again.
            _Date = DateTime.Now.ToString("yyyy-MM");

            // Column keys added here are the names that LoadData, Statistics and printing index
            // by. Receipt, Time and ID are hidden below but still hold row data.
            viewTable1.Columns.clear();
            viewTable1.Columns.Add("Date", "日期", 100, false);
            viewTable1.Columns.Add("Category", "类别", 100, false);
            viewTable1.Columns.Add("Summary", "摘要", 120, false);
            viewTable1.Columns.Add("Income", "收入", 100, true);
            viewTable1.Columns.Add("Outlay", "支出", 100, true);
            viewTable1.Columns.Add("Rest", "结余", 100, true);
            viewTable1.Columns.Add("Remarks", "备注", 100, false);
            viewTable1.Columns.Add("Receipt", "隐藏的单据", 100, false);
            viewTable1.Columns.Add("Time", "隐藏的日期时间", 100, false);
            viewTable1.Columns.Add("ID", "隐藏的索引", 100, false);

            viewTable1.Columns["Receipt"].Visible = false;
            viewTable1.Columns["Time"].Visible = false;
            viewTable1.Columns["ID"].Visible = false;

            // Sets the editing order Outlay → Remarks → Category.
            viewTable1.Columns["Outlay"].NextEditColumn = "Remarks";
            viewTable1.Columns["Remarks"].NextEditColumn = "Category";

            // Rest is only computed by LoadData as a running balance, so it cannot be edited.
            viewTable1.Columns["Rest"].ReadOnly = true;
            viewTable1.Columns["Receipt"].ReadOnly = true;

            // Applies the column changes before LoadData adds any rows.
            viewTable1.UpdateColumns();
            LoadData();
        }

        private void LoadData()
        {
            // A refresh rebuilds every row, and Total starts again from zero.
            viewTable1.Rows.Clear();

            // 包括上月结余的总额
            double Total = 0;

            //----------------------------------------------

            using (OleDB OleDB = new OleDB())
            {
                OleDB.setConn(_ConnStr);
                // Compares the Date text with the first day of the month, so only entries dated
                // before this month enter the opening balance.
                OleDB.NewCmd("select sum(Income) as Incomes,sum(Outlay) as Outlays from [Accounts] where [Date]<@Date");
                OleDB.AddParameter("@Date", _Date + "-01");
                OleDB.ExecuteReader();

                // When a row is read, the carry-forward row goes in at index 0. Its Income and
                // Outlay are 0, so only its Rest holds the prior balance.
                if (OleDB.DataReader.Read() == true)
                {
                    double Incomes = String.Source(OleDB.DataReader["Incomes"].ToString()).toDouble;
                    double Outlays = String.Source(OleDB.DataReader["Outlays"].ToString()).toDouble;

                    Total = Incomes - Outlays;

                    viewTable1.Rows.Add();
                    int index = viewTable1.Rows.Count - 1;

                    viewTable1.Rows[index]["Date"].Value = "-";
                    viewTable1.Rows[index]["Category"].Value = "-";
                    viewTable1.Rows[index]["Summary"].Value = "前期结转";
                    viewTable1.Rows[index]["Income"].ValueAsDouble = 0;
                    viewTable1.Rows[index]["Outlay"].ValueAsDouble = 0;
                    viewTable1.Rows[index]["Rest"].ValueAsDouble = Total;
                    viewTable1.Rows[index]["Remarks"].Value = "";
                    viewTable1.Rows[index]["Receipt"].Value = "";
                    // The carry-forward row has ID "0" because it is not a stored entry.
                    viewTable1.Rows[index]["ID"].Value = "0";
                    viewTable1.Rows[index].ReadOnly = true;
                }
            }

            //----------------------------------------------

            using (ClsAccounts ClsAccounts = new ClsAccounts())
            {
                using (OleDB OleDB = new OleDB())
                {
                    OleDB.setConn(_ConnStr);
                    // The LIKE prefix matches every Date that begins with "yyyy-MM". Ordering by
                    // ID sets the order in which the balance builds up.
                    OleDB.NewCmd("select * from [Accounts] where [Date] like @Date order by [ID] asc");
                    OleDB.AddParameter("@Date", _Date + "%");
                    ClsAccounts.GetDatas(OleDB.Command);

                    for (int i = 0; i < ClsAccounts.StructureCollection.Count; i++)
                    {
                        double Income = String.Source(ClsAccounts.StructureCollection[i].Income).toDouble;
                        double Outlay = String.Source(ClsAccounts.StructureCollection[i].Outlay).toDouble;
                        // The balance continues from the carry-forward. Example: carry-forward
                        // 500, then an entry with income 200 and outlay 50 gives Rest 650.
                        Total += Income - Outlay;

                        viewTable1.Rows.Add();
                        int index = viewTable1.Rows.Count - 1;
                        viewTable1.Rows[index]["ID"].ValueAsLong = ClsAccounts.StructureCollection[i].ID;
                        viewTable1.Rows[index]["Date"].Value = ClsAccounts.StructureCollection[i].Date;
                        viewTable1.Rows[index]["Category"].Value = ClsAccounts.StructureCollection[i].Category;
                        viewTable1.Rows[index]["Summary"].Value = ClsAccounts.StructureCollection[i].Summary;
                        viewTable1.Rows[index]["Income"].ValueAsDouble = Income;
                        viewTable1.Rows[index]["Outlay"].ValueAsDouble = Outlay;
                        viewTable1.Rows[index]["Rest"].ValueAsDouble = Total;
                        viewTable1.Rows[index]["Remarks"].Value = ClsAccounts.StructureCollection[i].Remarks;
                        viewTable1.Rows[index]["Receipt"].Value = ClsAccounts.StructureCollection[i].Receipt;
                        viewTable1.Rows[index].ReadOnly = true;
                    }
                }
            }

            //----------------------------------------------

            Statistics();
            viewTable1.Invalidate();
        }

        private void Statistics()
        {
            viewTable1.Statistics["Income"].ValueAsDouble = 0;
            viewTable1.Statistics["Outlay"].ValueAsDouble = 0;

            // The loop starts at 1 to leave row 0, the carry-forward row, out of the Income and
            // Outlay totals.
            for (int i = 1; i < viewTable1.Rows.Count; i++)
            {
                viewTable1.Statistics["Income"].ValueAsDouble += viewTable1.Rows[i]["Income"].ValueAsDouble;
                viewTable1.Statistics["Outlay"].ValueAsDouble += viewTable1.Rows[i]["Outlay"].ValueAsDouble;
            }
        }

        //----------------------------------------------
        // 工具栏

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // Runs the queries again for the same _Date fixed in Init.
            LoadData();
        }

        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            viewTable1.SendToExcel();
        }

        //--------------------

        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            // A new document is built on each click, and its BeginPrint handler resets the page
            // counters before the first page.
            PrintDialog printDialog1 = new PrintDialog();

            PrintDocument printDocument1 = new PrintDocument();
            printDocument1.BeginPrint += new PrintEventHandler(pDoc_BeginPrint);
            printDocument1.PrintPage += new PrintPageEventHandler(pDoc_PrintPage);
            printDialog1.Document = printDocument1;

            if (printDialog1.ShowDialog() == DialogResult.OK)
            {
                // Orientation comes from _PrintLandscape, which is false here, so printing is
                // portrait.
                printDocument1.DefaultPageSettings.Landscape = _PrintLandscape;
                printDocument1.Print();
            }
        }

        int _PageCount = 0;
        int _PageNow = 0;
        /// <summary>
        /// Rows per page, used both for the page count and for the footer position.
        /// </summary>
        int _PageRowCount = 40; //每页打印多少行
        string _PrintTime = "";
        string _PrintTitle = "";
        bool _PrintLandscape = false; //true:横向打印 false:纵向打印
        int _PageLeft = 20;
        int _PageTop = 60;

        private void pDoc_PrintPage(object sender, PrintPageEventArgs e)
        {
            // Width used to centre the title; landscape uses the wider value.
            int PaperWidth = 730;
            if (_PrintLandscape == true) PaperWidth = 1030;

            Graphics g = e.Graphics; //这个对象代表打印机中的一页纸

            Font fontH = new Font("宋体", 18, FontStyle.Bold);
            // Centres the title: x = left margin + (PaperWidth − measured title width) / 2.
            g.DrawString(_PrintTitle, fontH, Brushes.Black, _PageLeft + (PaperWidth - g.MeasureString(_PrintTitle, fontH).Width) / 2, _PageTop);

            // Puts the footer below a full page of rows. With UnitHeight 22 and 40 rows this is 60
            // + 60 + HeadsHeight + 880 = 1000 + HeadsHeight.
            int FootTop = _PageTop + 60 + viewTable1.HeadsHeight + viewTable1.UnitHeight * _PageRowCount;
            g.DrawString("于" + _PrintTime + "打印 第" + _PageNow + "页 共" + _PageCount + "页", new System.Drawing.Font("宋体", 10.5f), Brushes.Black, _PageLeft, FootTop + 5);
                
            // Each page prints _PageRowCount rows starting at row (_PageNow − 1) × _PageRowCount,
            // so page 2 starts at row 40. The last flag is true only on the final page.
            if (_PageNow < _PageCount) //页数未到最后一页
            {
                viewTable1.PrintOutput(e.Graphics, 
                    new Point(_PageLeft, _PageTop+60), 
                    (_PageNow - 1) * _PageRowCount, _PageRowCount, viewTable1.ColumnsWidth, false);

                // Setting HasMorePages to true makes the document raise PrintPage again for the
                // next page.
                e.HasMorePages = true; //设定是否发生PrintPage事件 true:发生
                _PageNow++;
            }
            else //最后一页
            {
                viewTable1.PrintOutput(e.Graphics, 
                    new Point(_PageLeft, _PageTop+60), 
                    (_PageNow - 1) * _PageRowCount, _PageRowCount, viewTable1.ColumnsWidth, true);
                e.HasMorePages = false;
            }
        }

        private void pDoc_BeginPrint(object sender, PrintEventArgs e)
        {
            // Integer division plus one for any remainder. With 85 rows, 85 / 40 = 2 and the
            // remainder 5 adds a page, giving 3. With 80 rows the result is 2, and with 0 rows it
            // is 1.
            _PageCount = viewTable1.Rows.Count / _PageRowCount;
            if (viewTable1.Rows.Count == 0) _PageCount = 1;
            if (viewTable1.Rows.Count % _PageRowCount != 0) _PageCount++;

            _PageNow = 1;
            _PrintTime = DateTime.Now.ToString("yyyy年MM月dd日 HH时mm分ss秒");
            // The title names the displayed month, not the month in which printing happens.
            _PrintTitle = DateTime.Parse(_Date + "-01").ToString("yyyy年MM月") +"账目明细";
        }
    }
}
