/*
 * Shows one month of account entries in a grid, with a carried-forward balance, a running balance
 * and income and outlay totals, and offers refresh, Excel export and paged printing. ConnStr must
 * be assigned before Init. Init points the shared data settings at that connection, picks the
 * previous month, defines the grid columns and calls LoadData. LoadData first sums all earlier
 * entries into a carry-forward row, then appends the month's rows while accumulating the balance,
 * and finally totals the columns through Statistics. Printing runs through PrintDocument events:
 * BeginPrint fixes the page count, title and timestamp, and PrintPage draws one slice of rows per
 * call using the shared paging fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Veltalix.UI.Tiles.Accounts {
    public partial class SYLSZ : UserControl {
        private string _ConnStr;
        /// <summary>
        /// Must be set before Init, because Init and every LoadData query read the backing field.
        /// </summary>
        public string ConnStr {
            get { return this._ConnStr; }
            set { this._ConnStr = value; }
        }
        /// <summary>
        /// Month being shown, in "yyyy-MM" form. The queries append "-01" or "%" to it, and the
        /// print title parses it.
        /// </summary>
        private string _Date;
        Table.ViewTable viewTable1;
        ToolStrip toolStrip1;
        ToolStripButton toolStripButton1;
        ToolStripSeparator toolStripSeparator1;
        ToolStripButton toolStripButton6;
        ToolStripSeparator toolStripSeparator3;
        ToolStripButton toolStripButton7;
        /// <summary>
        /// Builds the toolbar with refresh, Excel export and print buttons wired to their click
        /// handlers. The grid is anchored on all four sides so it resizes with the control.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SYLSZ));
            this.viewTable1 = new global::Veltalix.UI.Table.ViewTable();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton6 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton7 = new System.Windows.Forms.ToolStripButton();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // viewTable1
            // 
            this.viewTable1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.viewTable1.Location = new System.Drawing.Point(3, 59);
            this.viewTable1.Name = "viewTable1";
            this.viewTable1.Size = new System.Drawing.Size(826, 369);
            this.viewTable1.TabIndex = 10;
            this.viewTable1.UnitHeight = 22;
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
            this.toolStrip1.Size = new System.Drawing.Size(832, 56);
            this.toolStrip1.TabIndex = 9;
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
            // SYLSZ
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.viewTable1);
            this.Controls.Add(this.toolStrip1);
            this.Name = "SYLSZ";
            this.Size = new System.Drawing.Size(832, 431);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        
        /// <summary>
        /// Only creates the child controls; no columns or data exist until Init is called.
        /// </summary>
        public SYLSZ() {
            this.InitializeComponent();
        }

        public void Init()
        {
            this.BackColor = Color.White;
            this.Dock = DockStyle.Fill;

            Veltalix.Data.Tables.Setting.SetConnStr(this._ConnStr);         // 设置数据库连接

            // Defaults to the month before the current one, so a run during January shows December
            // of the previous year.
            this._Date = DateTime.Now.AddMonths(-1).ToString("yyyy-MM"); 
            this.viewTable1.Columns.clear();
            this.viewTable1.Columns.Add("Date", "日期", 100, false);
            this.viewTable1.Columns.Add("Category", "类别", 100, false);
            this.viewTable1.Columns.Add("Summary", "摘要", 120, false);
            this.viewTable1.Columns.Add("Income", "收入", 100, true);
            this.viewTable1.Columns.Add("Outlay", "支出", 100, true);
            this.viewTable1.Columns.Add("Rest", "结余", 100, true);
            this.viewTable1.Columns.Add("Remarks", "备注", 100, false);
            this.viewTable1.Columns.Add("Receipt", "隐藏的单据", 100, false);
            this.viewTable1.Columns.Add("Time", "隐藏的日期时间", 100, false);
            this.viewTable1.Columns.Add("ID", "隐藏的索引", 100, false);
            // These three columns stay in the grid so rows can carry values such as the record ID
            // and receipt, but they are hidden from view.
            this.viewTable1.Columns["Receipt"].Visible = false;
            this.viewTable1.Columns["Time"].Visible = false;
            this.viewTable1.Columns["ID"].Visible = false;

            this.viewTable1.Columns["Outlay"].NextEditColumn = "Remarks";
            this.viewTable1.Columns["Remarks"].NextEditColumn = "Category";

            // Rest holds the computed running balance, so it is not editable.
            this.viewTable1.Columns["Rest"].ReadOnly = true;
            this.viewTable1.Columns["Receipt"].ReadOnly = true;

            this.viewTable1.UpdateColumns();
            this.LoadData();
        }
        /// <summary>
        /// Rebuilds the grid from scratch on every call, so a refresh replaces everything shown
        /// before.
        /// </summary>
        private void LoadData() {
            this.viewTable1.Rows.Clear();

            #region 计算上月结转
            // Running balance shared by both regions. It starts as the carry-forward total and
            // then accumulates each row of the month.
            Double SumR = 0;
            using (Veltalix.Data.OleDB DbConn = new Veltalix.Data.OleDB())
            {
                DbConn.setConn(this._ConnStr);

                // Dates are compared as text against the first day of the month, so every entry
                // dated before that month counts toward the carry-forward.
                DbConn.NewCmd("select sum(Income) as Incomes,sum(Outlay) as Outlays from [Accounts] where [Date]<@Date");
                DbConn.AddParameter("@Date", this._Date + "-01");
                DbConn.ExecuteReader();

                if (DbConn.DataReader.Read())
                {
                    Double Inc = Veltalix.String.Source(DbConn.DataReader["Incomes"].ToString()).toDouble;
                    Double Out = Veltalix.String.Source(DbConn.DataReader["Outlays"].ToString()).toDouble;
                    SumR = Inc - Out;

                    // The carry-forward row shows zero income and outlay with only the balance
                    // filled in. For example, earlier income of 500 and outlay of 200 give a Rest
                    // of 300.
                    this.viewTable1.Rows.Add();
                    Int32 i = this.viewTable1.Rows.Count - 1;
                    this.viewTable1.Rows[i]["Date"].Value = "-";
                    this.viewTable1.Rows[i]["Category"].Value = "-";
                    this.viewTable1.Rows[i]["Summary"].Value = "前期结转";
                    this.viewTable1.Rows[i]["Income"].ValueAsDouble = 0;
                    this.viewTable1.Rows[i]["Outlay"].ValueAsDouble = 0;
                    this.viewTable1.Rows[i]["Rest"].ValueAsDouble = SumR;
                    this.viewTable1.Rows[i]["Remarks"].Value = "";
                    this.viewTable1.Rows[i]["Receipt"].Value = "";
                    this.viewTable1.Rows[i]["ID"].Value = "0";
                    this.viewTable1.Rows[i].ReadOnly = true;
                }
            }
            #endregion

            #region 获取数据并且输出
            using (Veltalix.Data.Tables.ClsAccounts t = new Veltalix.Data.Tables.ClsAccounts())
            {
                using (Veltalix.Data.OleDB DbConn = new Veltalix.Data.OleDB())
                {
                    DbConn.setConn(this._ConnStr);

                    // The "%" suffix makes LIKE match every date starting with the month, and
                    // ordering by ID fixes the sequence that the running balance follows.
                    DbConn.NewCmd("select * from [Accounts] where [Date] like @Date order by [ID] asc");
                    DbConn.AddParameter("@Date", this._Date + "%");

                    t.GetDatas(DbConn.Command);
                    for (Int32 i = 0; i < t.StructureCollection.Count; i++)
                    {
                        Double In = Veltalix.String.Source(t.StructureCollection[i].Income).toDouble;
                        Double Out = Veltalix.String.Source(t.StructureCollection[i].Outlay).toDouble;

                        // Each row's Rest is the balance after that entry. For example, 300
                        // carried forward plus income 50 minus outlay 20 gives 330.
                        SumR = SumR + In - Out;
                        this.viewTable1.Rows.Add();
                        Int32 l = this.viewTable1.Rows.Count - 1;
                        this.viewTable1.Rows[l]["ID"].ValueAsLong = t.StructureCollection[i].ID;
                        this.viewTable1.Rows[l]["Date"].Value = t.StructureCollection[i].Date;
                        this.viewTable1.Rows[l]["Category"].Value = t.StructureCollection[i].Category;
                        this.viewTable1.Rows[l]["Summary"].Value = t.StructureCollection[i].Summary;
                        this.viewTable1.Rows[l]["Income"].ValueAsDouble = In;
                        this.viewTable1.Rows[l]["Outlay"].ValueAsDouble = Out;
                        this.viewTable1.Rows[l]["Rest"].ValueAsDouble = SumR;
                        this.viewTable1.Rows[l]["Remarks"].Value = t.StructureCollection[i].Remarks;
                        this.viewTable1.Rows[l]["Receipt"].Value = t.StructureCollection[i].Receipt;
                        this.viewTable1.Rows[l].ReadOnly = true;
                    }
                }
            }
            #endregion

            // Totals are recomputed after all rows exist, and Invalidate makes the grid repaint
            // with the new content.
            this.Statistics();
            this.viewTable1.Invalidate();
        }

        private void Statistics() {    // 小记
            this.viewTable1.Statistics["Income"].ValueAsDouble = 0;
            this.viewTable1.Statistics["Outlay"].ValueAsDouble = 0;

            // Starts at index 1 so the first row, which is the carry-forward row when the query
            // returned one, is not added into the totals.
            for (Int32 i = 1; i < this.viewTable1.Rows.Count; i++) {
                this.viewTable1.Statistics["Income"].ValueAsDouble = this.viewTable1.Statistics["Income"].ValueAsDouble + this.viewTable1.Rows[i]["Income"].ValueAsDouble;
                this.viewTable1.Statistics["Outlay"].ValueAsDouble = this.viewTable1.Statistics["Outlay"].ValueAsDouble + this.viewTable1.Rows[i]["Outlay"].ValueAsDouble;
            }
        }

        #region 按钮事件
        private void toolStripButton1_Click(Object sender, EventArgs e) {
            this.LoadData();
        }
        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            this.viewTable1.SendToExcel();
        }
        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            // Event handlers are attached before the dialog is shown. The orientation from
            // _PrintLandscape is applied only after the user confirms with OK.
            System.Windows.Forms.PrintDialog dialog = new PrintDialog();
            System.Drawing.Printing.PrintDocument pDoc = new System.Drawing.Printing.PrintDocument();
            pDoc.BeginPrint += new System.Drawing.Printing.PrintEventHandler(this.pDoc_BeginPrint);
            pDoc.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.pDoc_PrintPage);
            dialog.Document = pDoc;
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                pDoc.DefaultPageSettings.Landscape = this._PrintLandscape;
                pDoc.Print();
            }
        }
        #endregion

        #region 打印及预览
        private void pDoc_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Usable width for centring the title switches between the portrait and landscape
            // values.
            Int32 PaperWidth = 730;
            if (this._PrintLandscape) PaperWidth = 1030;

            Graphics graphics = e.Graphics;
            Font fontTitle = new Font("宋体", 18, FontStyle.Bold);
            // Centres the title by subtracting its measured width from the paper width and halving
            // the remainder.
            graphics.DrawString(this._PrintTitle, fontTitle, Brushes.Black, this._PageLeft + ((PaperWidth - graphics.MeasureString(this._PrintTitle, fontTitle).Width) / 2), this._PageTop);

            // The footer sits below the title space, the header row and a full page of rows, even
            // on a shorter last page. For example, with UnitHeight 22 and 40 rows per page, the
            // rows take 880 units.
            Int32 FootTop = this._PageTop + 60 + this.viewTable1.HeadsHeight + (this.viewTable1.UnitHeight * this._PageRowCount);
            graphics.DrawString("于" + this._PrintTime + "打印 第" + this._PageNow + "页 共" + this._PageCount + "页", new Font("宋体", 10.5F), Brushes.Black, this._PageLeft, FootTop + 5);

            // Each call prints the rows starting at (_PageNow - 1) * _PageRowCount, so page 2
            // starts at row 40. Only the final page passes true as the last argument and sets
            // HasMorePages to false.
            if (this._PageNow < this._PageCount)
            {
                this.viewTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), ((this._PageNow - 1) * this._PageRowCount), this._PageRowCount, this.viewTable1.ColumnsWidth, false);
                e.HasMorePages = true;
                this._PageNow++;
            }
            else
            {
                this.viewTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), ((this._PageNow - 1) * this._PageRowCount), this._PageRowCount, this.viewTable1.ColumnsWidth, true);
                e.HasMorePages = false;
            }
        }
        private void pDoc_BeginPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
        {
            // Page count is the row count divided by rows per page, rounded up, with a minimum of
            // one. For example, 85 rows give 2 plus 1 for the remainder, so 3 pages, and 0 rows
            // give 1.
            this._PageCount = this.viewTable1.Rows.Count / this._PageRowCount;
            if (this.viewTable1.Rows.Count == 0) this._PageCount = 1;
            if (this.viewTable1.Rows.Count % this._PageRowCount != 0) this._PageCount++;
            // Resetting to page 1 here lets the same document start over correctly, since
            // PrintPage advances this counter.
            this._PageNow = 1;

            this._PrintTime = DateTime.Now.ToString("yyyy年MM月dd日 HH时mm分ss秒");
            this._PrintTitle = DateTime.Parse(this._Date + "-01").ToString("yyyy年MM月") + "账目明细";
        }

        private Int32 _PageCount = 0;
        private Int32 _PageNow = 0;
        /// <summary>
        /// Shared by BeginPrint and PrintPage. It must stay above zero because BeginPrint divides
        /// by it.
        /// </summary>
        private Int32 _PageRowCount = 40;
        private string _PrintTime = "";
        private string _PrintTitle = "";
        private Boolean _PrintLandscape = false;
        private Int32 _PageLeft = 20;
        private Int32 _PageTop = 60;
        #endregion
    }
}
