/*
 * Shows one day's account entries (the day before the current date) in a ViewTable with a running
 * balance, and lets the user refresh, export to Excel or print them. ConnStr must be set before
 * Init, which builds the columns and then calls LoadData. The refresh button calls LoadData again
 * for the same date. LoadData first sums all earlier incomes and outlays into a read-only
 * carry-forward row, then appends each entry of the day in ID order, carrying the balance forward,
 * and finally totals the Income and Outlay columns through Statistics. Printing runs through a
 * PrintDocument: its BeginPrint handler sets the page count, title and print time, and its
 * PrintPage handler draws 40 rows per page, the two handlers sharing the page fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Veltalix.Data;
using Veltalix.UI.Table;
using Veltalix.Data.Tables;
namespace Veltalix.UI.Tiles.Accounts
{
    public class ZRLSZ : System.Windows.Forms.UserControl
    {        
        /// <summary>
        /// Passed both to Setting.SetConnStr and to each OleDB connection opened in LoadData.
        /// </summary>
        private string _ConnStr;
        /// <summary>
        /// The report date as yyyy-MM-dd text, set in Init; it is the parameter of both queries and
        /// is parsed back in pDoc_BeginPrint for the title, so Init must run before printing.
        /// </summary>
        private string _Date;
        public string ConnStr
        {
            set { _ConnStr = value; }
            get { return _ConnStr; }
        }
        public void Init() 
        {
            this.Dock = DockStyle.Fill;
            Setting.SetConnStr(_ConnStr);
            // Yesterday, fixed at Init time; a later refresh reuses this value rather than
            // recomputing it.
            _Date = DateTime.Now.AddDays(-1).ToString("yyyy-MM-dd");
            //Columns
            viewTable1.Columns.clear();
            // These column keys are the names that LoadData, Statistics and the settings below
            // look up.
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
            // Receipt, Time and ID stay in each row but are not shown.
            viewTable1.Columns["Receipt"].Visible = false;
            viewTable1.Columns["Time"].Visible = false;
            viewTable1.Columns["ID"].Visible = false;
            viewTable1.Columns["Outlay"].NextEditColumn = "Remarks";
            viewTable1.Columns["Remarks"].NextEditColumn = "Category";
            // Rest comes from the running balance computed in LoadData, so it is not editable.
            viewTable1.Columns["Rest"].ReadOnly = true;
            viewTable1.Columns["Receipt"].ReadOnly = true;
            viewTable1.UpdateColumns();
            //Update data
            LoadData();
        }
        private void LoadData() 
        {
            // Clearing first makes a reload rebuild the table instead of appending to it, and lets
            // the carry-forward row become row 0.
            viewTable1.Rows.Clear();
            double LeftMoneys = 0;
            using (OleDB myData = new OleDB())
            {
                myData.setConn(_ConnStr);
                // Sums over entries strictly before _Date give the opening balance; for example,
                // incomes of 500 and outlays of 200 give a carry-forward Rest of 300.
                myData.NewCmd("select sum(Income) as Incomes,sum(Outlay) as Outlays from [Accounts] where [Date]<@Date");
                myData.AddParameter("@Date", _Date);
                myData.ExecuteReader();
                if (myData.DataReader.Read())
                {
                    double JSZK = Veltalix.String.Source(myData.DataReader["Incomes"].ToString()).toDouble;
                    double DBZK = Veltalix.String.Source(myData.DataReader["Outlays"].ToString()).toDouble;
                    LeftMoneys = JSZK - DBZK;
                    viewTable1.Rows.Add();
                    // The row just added is always the last one.
                    int ROW = viewTable1.Rows.Count - 1;
                    viewTable1.Rows[ROW]["Date"].Value = "-";
                    viewTable1.Rows[ROW]["Category"].Value = "-";
                    viewTable1.Rows[ROW]["Summary"].Value = "前期结转";
                    // Zero Income and Outlay keep the carry-forward row from adding to the column
                    // totals.
                    viewTable1.Rows[ROW]["Income"].ValueAsDouble = 0;
                    viewTable1.Rows[ROW]["Outlay"].ValueAsDouble = 0;
                    viewTable1.Rows[ROW]["Rest"].ValueAsDouble = LeftMoneys;
                    viewTable1.Rows[ROW]["Remarks"].Value = "";
                    viewTable1.Rows[ROW]["Receipt"].Value = "";
                    viewTable1.Rows[ROW]["ID"].Value = "0";
                    viewTable1.Rows[ROW].ReadOnly = true;                
                }
            } 
            using (ClsAccounts TableAccounts = new ClsAccounts())
            {
                using (OleDB myAccounts = new OleDB())
                {
                    myAccounts.setConn(_ConnStr);
                    // Only entries dated exactly _Date are loaded, in ID order, so the running
                    // balance follows entry order.
                    myAccounts.NewCmd("select * from [Accounts] where [Date]=@Date order by [ID] asc");
                    myAccounts.AddParameter("@Date", _Date);
                    TableAccounts.GetDatas(myAccounts.Command);
                    for (int i = 0; i < TableAccounts.StructureCollection.Count; i++)
                    {
                        double Income = Veltalix.String.Source(TableAccounts.StructureCollection[i].Income).toDouble;
                        double Outlay = Veltalix.String.Source(TableAccounts.StructureCollection[i].Outlay).toDouble;                        
                        // The balance continues from the carry-forward: from 300, an entry with
                        // income 100 gives 400, and a following outlay of 50 gives 350.
                        LeftMoneys = LeftMoneys + (Income - Outlay);
                        viewTable1.Rows.Add();
                        int ROW = viewTable1.Rows.Count - 1;
                        viewTable1.Rows[ROW]["ID"].ValueAsLong = TableAccounts.StructureCollection[i].ID;
                        viewTable1.Rows[ROW]["Date"].Value = TableAccounts.StructureCollection[i].Date;
                        viewTable1.Rows[ROW]["Category"].Value = TableAccounts.StructureCollection[i].Category;
                        viewTable1.Rows[ROW]["Summary"].Value = TableAccounts.StructureCollection[i].Summary;
                        viewTable1.Rows[ROW]["Income"].ValueAsDouble = Income;
                        viewTable1.Rows[ROW]["Outlay"].ValueAsDouble = Outlay;
                        viewTable1.Rows[ROW]["Rest"].ValueAsDouble = LeftMoneys;
                        viewTable1.Rows[ROW]["Remarks"].Value = TableAccounts.StructureCollection[i].Remarks;
                        viewTable1.Rows[ROW]["Receipt"].Value = TableAccounts.StructureCollection[i].Receipt;
                        // Each entry row is read-only, like the carry-forward row.
                        viewTable1.Rows[ROW].ReadOnly = true;                    
                    }
                }
            }
            // Totals are recomputed only after every row is filled, then the table is repainted.
            Statistics();
            viewTable1.Invalidate();
        }
        private void Statistics() 
        {
            // Resetting first keeps repeated loads from adding onto the old totals.
            viewTable1.Statistics["Income"].ValueAsDouble = 0;
            viewTable1.Statistics["Outlay"].ValueAsDouble = 0;
            // Starting at 1 skips row 0, which LoadData fills with the carry-forward row whenever
            // the sum query yields a row.
            for (int i = 1; i < viewTable1.Rows.Count; i++)
            {
                viewTable1.Statistics["Income"].ValueAsDouble = viewTable1.Statistics["Income"].ValueAsDouble + viewTable1.Rows[i]["Income"].ValueAsDouble;
                viewTable1.Statistics["Outlay"].ValueAsDouble = viewTable1.Statistics["Outlay"].ValueAsDouble + viewTable1.Rows[i]["Outlay"].ValueAsDouble;
            }
        }
        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // Reloads for the same _Date set in Init.
            LoadData();
        }
        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            viewTable1.SendToExcel();
        }
        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            //选择打印机，开始打印
            PrintDialog pd = new PrintDialog();
            // The handlers are wired before the dialog, so Print() raises BeginPrint, which resets
            // the page state, and then PrintPage once per page.
            System.Drawing.Printing.PrintDocument pDocument = new System.Drawing.Printing.PrintDocument();
            pDocument.BeginPrint += new System.Drawing.Printing.PrintEventHandler(pDoc_BeginPrint);
            pDocument.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(pDoc_PrintPage);
            pd.Document = pDocument;
            if (pd.ShowDialog() == DialogResult.OK)
            {
                // Orientation is applied only after the user confirms; _PrintLandscape also picks
                // the width used to center the title.
                pDocument.DefaultPageSettings.Landscape = _PrintLandscape;
                pDocument.Print();
            }

        }
        //打印
        private int _PageCount = 0;
        private int _PageNow = 0;
        /// <summary>
        /// Rows per printed page; BeginPrint divides the row count by it, and PrintPage uses it for
        /// the start row and the footer position.
        /// </summary>
        private int _PageRowCount = 40;
        private string _PrintTime = "";
        private string _PrintTitle = "";
        private bool _PrintLandscape = false;
        private int _PageLeft = 20;
        /// <summary>
        /// The title is drawn at _PageTop and the table 60 units below it.
        /// </summary>
        private int _PageTop = 60;
        private void pDoc_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            int A4Width = 730;
            // Width used to center the title: 730 in portrait, 1030 in landscape.
            if (_PrintLandscape) A4Width = 1030;
            System.Drawing.Graphics g = e.Graphics;//获得绘图对象
            Font printFontTitle = new Font("宋体", 18f, FontStyle.Bold);
            g.DrawString(_PrintTitle, printFontTitle, Brushes.Black, _PageLeft + (A4Width - g.MeasureString(_PrintTitle, printFontTitle).Width) / 2, _PageTop);
            // The footer sits below a full page of rows even on a short last page: the 60 title
            // offset, plus the header height, plus 40 row heights.
            int FootTop = _PageTop + 60 + viewTable1.HeadsHeight + viewTable1.UnitHeight * _PageRowCount;
            g.DrawString("于" + _PrintTime + "打印 第" + _PageNow + "页 共" + _PageCount + "页", new System.Drawing.Font("宋体", 10.5f), Brushes.Black, _PageLeft, FootTop + 5);

            // Page n prints 40 rows starting at (n-1)*40, so with 3 pages, page 3 starts at row
            // 80; _PageNow advances only while pages remain, and only the last page passes true as
            // the final PrintOutput argument.
            if (_PageNow < _PageCount)
            {
                viewTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), (_PageNow - 1) * _PageRowCount, _PageRowCount, viewTable1.ColumnsWidth, false);
                e.HasMorePages = true;
                _PageNow++;
            }
            else
            {
                viewTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), (_PageNow - 1) * _PageRowCount, _PageRowCount, viewTable1.ColumnsWidth, true);
                e.HasMorePages = false;

            }
        }
        private void pDoc_BeginPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
        {
            //计算总页数
            _PageCount = viewTable1.Rows.Count / _PageRowCount;
            // After the whole-page division, an empty table still gets one page and any remainder
            // adds a page: 85 rows give 2 and then 3, while 80 rows stay at 2.
            if (viewTable1.Rows.Count == 0) _PageCount = 1;
            if (viewTable1.Rows.Count % _PageRowCount != 0) _PageCount++;
            // Numbering restarts at 1 for each print job, since PrintPage counts up from here.
            _PageNow = 1;
            _PrintTime = DateTime.Now.ToString("yyyy年MM月dd日 HH时mm分ss秒");
            // The title uses the report date, not the print date.
            _PrintTitle = DateTime.Parse(_Date).ToString("yyyy年MM月dd日") + "账目明细";
        }

        //intial
        private ToolStrip toolStrip1;
        private ToolStripButton toolStripButton6;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripButton toolStripButton7;
        private ToolStripButton toolStripButton1;
        private ToolStripSeparator toolStripSeparator1;
        private ViewTable viewTable1;
        private IContainer components = null;
        public ZRLSZ()
        {
            InitializeComponent();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a 56-high toolbar holding the refresh, Excel export and print buttons,
        /// with the table placed at y 59 and anchored on all four sides so it resizes with the
        /// control.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ZRLSZ));
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton6 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton7 = new System.Windows.Forms.ToolStripButton();
            this.viewTable1 = new Veltalix.UI.Table.ViewTable();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripSeparator1,
            this.toolStripButton6,
            this.toolStripSeparator3,
            this.toolStripButton7});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(784, 56);
            this.toolStrip1.TabIndex = 5;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(60, 53);
            this.toolStripButton1.Text = "刷新列表";
            this.toolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButton1.Click += new System.EventHandler(this.toolStripButton1_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 56);
            // 
            // toolStripButton6
            // 
            this.toolStripButton6.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton6.Image")));
            this.toolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton6.Name = "toolStripButton6";
            this.toolStripButton6.Size = new System.Drawing.Size(77, 53);
            this.toolStripButton6.Text = "导出到Excel";
            this.toolStripButton6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButton6.Click += new System.EventHandler(this.toolStripButton6_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 56);
            // 
            // toolStripButton7
            // 
            this.toolStripButton7.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton7.Image")));
            this.toolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton7.Name = "toolStripButton7";
            this.toolStripButton7.Size = new System.Drawing.Size(36, 53);
            this.toolStripButton7.Text = "打印";
            this.toolStripButton7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButton7.Click += new System.EventHandler(this.toolStripButton7_Click);
            // 
            // viewTable1
            // 
            this.viewTable1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.viewTable1.Location = new System.Drawing.Point(3, 59);
            this.viewTable1.Name = "viewTable1";
            this.viewTable1.Size = new System.Drawing.Size(778, 501);
            this.viewTable1.TabIndex = 6;
            this.viewTable1.UnitHeight = 22;
            // 
            // ZRLSZ
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.viewTable1);
            this.Controls.Add(this.toolStrip1);
            this.Name = "ZRLSZ";
            this.Size = new System.Drawing.Size(784, 563);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
