/*
 * A WinForms user control that shows the account entries for one day in a Veltalix grid. The
 * grid's first row is an opening balance built from all earlier records, followed by the day's
 * rows with a running balance and income/outlay totals. ConnStr must be set before Init, which
 * builds the columns, enters view mode and loads the data. The Edit button unlocks the grid and
 * reloads it, which appends a blank row. Saving inserts complete unsaved rows and reloads.
 * Printing pages through the rows using the _Page fields, which the print handlers share.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Veltalix.UI.Tiles.Accounts
{
	public class JRZM : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Paging state for one print job: pDoc_BeginPrint resets it and each pDoc_PrintPage call
		/// reads it and advances it.
		/// </summary>
		int _PageCount = 0;
		int _PageNow = 0;
		/// <summary>
		/// Rows per printed page. It is used to slice rows for PrintOutput, to place the footer
		/// below a full page of rows and to count pages.
		/// </summary>
		int _PageRowCount = 40;
		string _PrintTime = "";
		string _PrintTitle = "";
		bool _PrintLandscape = false;
		/// <summary>
		/// Left and top print margins in page units; the table starts 60 below _PageTop to leave
		/// room for the title.
		/// </summary>
		int _PageLeft = 20;
		int _PageTop = 60;
		/// <summary>
		/// Used by Init for Setting.SetConnStr and by both queries in LoadData.
		/// </summary>
		string _ConnStr;
		public string ConnStr { get { return _ConnStr; } set { _ConnStr = value; } }
		/// <summary>
		/// The day being shown, as "yyyy-MM-dd". Init sets it to today; the queries, the date
		/// picker default and the print title all read it.
		/// </summary>
		string _Date;
		private System.Windows.Forms.ToolStrip toolStrip1;
		private System.Windows.Forms.ToolStripButton toolStripButton1;
		private System.Windows.Forms.ToolStripButton toolStripButton2;
		private Veltalix.UI.Table.DataTable dataTable1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripButton toolStripButton3;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripButton toolStripButton5;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripButton toolStripButton6;
		private System.Windows.Forms.ToolStripButton toolStripButton7;
		private System.Windows.Forms.ToolStripButton toolStripButton8;
		private System.ComponentModel.IContainer components = null;

		public JRZM()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Must run after ConnStr is assigned, because LoadData opens connections with _ConnStr.
		/// </summary>
		public void Init()
		{
			this.Dock = DockStyle.Fill;
			Veltalix.Data.Tables.Setting.SetConnStr(_ConnStr);

			_Date = DateTime.Now.ToString("yyyy-MM-dd");

			// Receipt, Time and ID are hidden bookkeeping columns. An empty ID marks a row not yet
			// saved, which Save and the delete button rely on.
			dataTable1.Columns.clear();
			dataTable1.Columns.Add("Date", "日期", 100, false);
			dataTable1.Columns.Add("Category", "类别", 100, false);
			dataTable1.Columns.Add("Summary", "摘要", 120, false);
			dataTable1.Columns.Add("Income", "收入", 100, true);
			dataTable1.Columns.Add("Outlay", "支出", 100, true);
			dataTable1.Columns.Add("Rest", "结余", 100, true);
			dataTable1.Columns.Add("Remarks", "备注", 100, false);
			dataTable1.Columns.Add("Receipt", "隐藏的单据", 100, false);
			dataTable1.Columns.Add("Time", "隐藏的日期时间", 100, false);
			dataTable1.Columns.Add("ID", "隐藏的索引", 100, false);
			dataTable1.Columns["Receipt"].Visible = false;
			dataTable1.Columns["Time"].Visible = false;
			dataTable1.Columns["ID"].Visible = false;
			// Chains the Enter-key edit order so that Outlay goes to Remarks and Remarks wraps to
			// Category.
			dataTable1.Columns["Outlay"].NextEditColumn = "Remarks";
			dataTable1.Columns["Remarks"].NextEditColumn = "Category";
			dataTable1.Columns["Rest"].ReadOnly = true;
			dataTable1.Columns["Receipt"].ReadOnly = true;
			dataTable1.UpdateColumns();

			// ViewMode runs before LoadData so the grid is read-only and LoadData does not append
			// a blank entry row.
			ViewMode();
			LoadData();
		}

		private void EditMode()
		{
			toolStripButton1.Visible = false;
			toolStripButton8.Visible = true;
			toolStripButton2.Enabled = true;
			toolStripButton3.Enabled = true;
			toolStripButton5.Enabled = true;
			dataTable1.ReadOnly = false;
		}

		private void ViewMode()
		{
			toolStripButton1.Visible = true;
			toolStripButton8.Visible = false;
			toolStripButton2.Enabled = false;
			toolStripButton3.Enabled = false;
			toolStripButton5.Enabled = false;
			dataTable1.ReadOnly = true;
		}

		/// <summary>
		/// Rebuilds the grid from the database. Row 0 is the opening balance, and the remaining
		/// rows carry a running Rest.
		/// </summary>
		private void LoadData()
		{
			dataTable1.Rows.Clear();

			double Rest = 0;
			using (Veltalix.Data.OleDB db = new Veltalix.Data.OleDB())
			{
				db.setConn(_ConnStr);
				// Sums every record dated before _Date to get the opening balance; for example,
				// incomes 500 and outlays 200 give Rest 300.
				db.NewCmd("select sum(Income) as Incomes,sum(Outlay) as Outlays from [Accounts] where [Date]<@Date");
				db.AddParameter("@Date", _Date);
				db.ExecuteReader();
				if (db.DataReader.Read())
				{
					double Incomes = Veltalix.String.Source(db.DataReader["Incomes"].ToString()).toDouble;
					double Outlays = Veltalix.String.Source(db.DataReader["Outlays"].ToString()).toDouble;
					Rest = Incomes - Outlays;

					dataTable1.Rows.Add();
					int n = dataTable1.Rows.Count - 1;
					dataTable1.Rows[n]["Date"].Value = "-";
					dataTable1.Rows[n]["Category"].Value = "-";
					dataTable1.Rows[n]["Summary"].Value = "前期结转";
					dataTable1.Rows[n]["Income"].ValueAsDouble = 0;
					dataTable1.Rows[n]["Outlay"].ValueAsDouble = 0;
					dataTable1.Rows[n]["Rest"].ValueAsDouble = Rest;
					dataTable1.Rows[n]["Remarks"].Value = "";
					dataTable1.Rows[n]["Receipt"].Value = "";
					// A non-empty ID keeps this row out of Save and makes the delete button refuse
					// it.
					dataTable1.Rows[n]["ID"].Value = "0";
					dataTable1.Rows[n].ReadOnly = true;
				}
			}

			using (Veltalix.Data.Tables.ClsAccounts t = new Veltalix.Data.Tables.ClsAccounts())
			{
				using (Veltalix.Data.OleDB db = new Veltalix.Data.OleDB())
				{
					db.setConn(_ConnStr);
					db.NewCmd("select * from [Accounts] where [Date]=@Date order by [ID] asc");
					db.AddParameter("@Date", _Date);
					t.GetDatas(db.Command);

					for (int i = 0; i < t.StructureCollection.Count; i++)
					{
						double Income = Veltalix.String.Source(t.StructureCollection[i].Income).toDouble;
						double Outlay = Veltalix.String.Source(t.StructureCollection[i].Outlay).toDouble;
						// The running balance continues from the opening balance; for example, 300
						// + 50 income − 20 outlay gives a Rest of 330.
						Rest += Income - Outlay;
						dataTable1.Rows.Add();
						int n = dataTable1.Rows.Count - 1;
						dataTable1.Rows[n]["ID"].ValueAsLong = t.StructureCollection[i].ID;
						dataTable1.Rows[n]["Date"].Value = t.StructureCollection[i].Date;
						dataTable1.Rows[n]["Category"].Value = t.StructureCollection[i].Category;
						dataTable1.Rows[n]["Summary"].Value = t.StructureCollection[i].Summary;
						dataTable1.Rows[n]["Income"].ValueAsDouble = Income;
						dataTable1.Rows[n]["Outlay"].ValueAsDouble = Outlay;
						dataTable1.Rows[n]["Rest"].ValueAsDouble = Rest;
						dataTable1.Rows[n]["Remarks"].Value = t.StructureCollection[i].Remarks;
						dataTable1.Rows[n]["Receipt"].Value = t.StructureCollection[i].Receipt;
						// Loaded rows stay locked even in edit mode. ItemEditBeginning checks this
						// flag, so only new rows get the pickers.
						dataTable1.Rows[n].ReadOnly = true;
					}
				}
				Statistics();
				dataTable1.ItemSelect(0, 0);

				// In edit mode a blank row is appended so the user can start typing straight away.
				if (dataTable1.ReadOnly == false)
				{
					AddLine();
				}
			}
		}

		public void Destroy()
		{
		}

		private void MainControl_Load(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Fills the last row with the current date and timestamp and carries the Rest from the row
		/// above. It therefore needs at least one earlier row.
		/// </summary>
		void FillNewRow()
		{
			int n = dataTable1.Rows.Count - 1;
			DateTime Now = DateTime.Now;
			dataTable1.Rows[n]["Date"].Value = Now.ToString("yyyy-MM-dd");
			dataTable1.Rows[n]["Time"].Value = Now.ToString("yyyy-MM-dd HH:mm:ss");
			dataTable1.Rows[n]["Rest"].ValueAsDouble = dataTable1.Rows[n - 1]["Rest"].ValueAsDouble;
		}

		private void dataTable1_RowAdded(object sender, Veltalix.UI.Table.TableEventArgs e)
		{
			FillNewRow();
		}

		private void toolStripButton5_Click(object sender, EventArgs e)
		{
			Save();
		}

		/// <summary>
		/// Adds a blank row, prefills it and moves the selection to its Category cell.
		/// </summary>
		private void AddLine()
		{
			dataTable1.Rows.Add();
			FillNewRow();
			Statistics();
			dataTable1.ItemSelect("Category", dataTable1.Rows.Count - 1);
		}

		/// <summary>
		/// Inserts each new row, then reloads so the saved rows come back with IDs and locked.
		/// </summary>
		private void Save()
		{
			dataTable1.ItemSelectClear();
			for (int i = 0; i < dataTable1.Rows.Count; i++)
			{
				// Only unsaved rows that have both a Category and a Summary are stored. Incomplete
				// new rows are not inserted and disappear on the reload.
				if (dataTable1.Rows[i]["ID"].Value == "" && dataTable1.Rows[i]["Category"].Value != "" && dataTable1.Rows[i]["Summary"].Value != "")
				{
					using (Veltalix.Data.Tables.ClsAccounts t = new Veltalix.Data.Tables.ClsAccounts())
					{
						t.Structure.Date = dataTable1.Rows[i]["Date"].Value;
						t.Structure.Category = dataTable1.Rows[i]["Category"].Value;
						t.Structure.Income = dataTable1.Rows[i]["Income"].ValueAsDouble.ToString();
						t.Structure.Outlay = dataTable1.Rows[i]["Outlay"].ValueAsDouble.ToString();
						t.Structure.Receipt = dataTable1.Rows[i]["Receipt"].Value;
						t.Structure.Remarks = dataTable1.Rows[i]["Remarks"].Value;
						t.Structure.Summary = dataTable1.Rows[i]["Summary"].Value;
						t.Structure.Time = dataTable1.Rows[i]["Time"].Value;
						t.Add();
					}
				}
			}
			LoadData();
		}

		/// <summary>
		/// Recomputes the footer totals for Income and Outlay.
		/// </summary>
		private void Statistics()
		{
			dataTable1.Statistics["Income"].ValueAsDouble = 0;
			dataTable1.Statistics["Outlay"].ValueAsDouble = 0;
			// Starts at row 1 to leave out the opening-balance row, so the totals cover this day
			// only.
			for (int i = 1; i < dataTable1.Rows.Count; i++)
			{
				dataTable1.Statistics["Income"].ValueAsDouble += dataTable1.Rows[i]["Income"].ValueAsDouble;
				dataTable1.Statistics["Outlay"].ValueAsDouble += dataTable1.Rows[i]["Outlay"].ValueAsDouble;
			}
		}

		private void dataTable1_ItemValueChanged(object sender, Veltalix.UI.Table.TableEventArgs e)
		{
			switch (dataTable1.ColumnSubs[e.ColumnIndex].Column.Name)
			{
				case "Income":
				case "Outlay":
					// Writes the value back through ValueAsDouble so the cell holds its numeric
					// form.
					dataTable1.Rows[e.RowIndex][e.ColumnIndex].ValueAsDouble = dataTable1.Rows[e.RowIndex][e.ColumnIndex].ValueAsDouble;
					// Recomputes Rest from the edited row down to the end. For example, a previous
					// Rest of 100 plus income 50 minus outlay 20 gives 130, and each later row
					// builds on that.
					for (int i = e.RowIndex; i < dataTable1.Rows.Count; i++)
						dataTable1.Rows[i]["Rest"].ValueAsDouble = dataTable1.Rows[i - 1]["Rest"].ValueAsDouble + dataTable1.Rows[i]["Income"].ValueAsDouble - dataTable1.Rows[i]["Outlay"].ValueAsDouble;
					Statistics();
					break;
			}
		}

		private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{

		}

		/// <summary>
		/// Switches to edit mode and reloads, so LoadData appends a blank row while ReadOnly is
		/// false.
		/// </summary>
		private void toolStripButton1_Click(object sender, EventArgs e)
		{
			EditMode();
			LoadData();
		}

		private void toolStripButton8_Click(object sender, EventArgs e)
		{
			dataTable1.ItemSelect(0, 0);
			// ViewMode runs before Save, so Save's reload leaves no blank row.
			ViewMode();
			Save();
		}

		private void toolStripButton2_Click(object sender, EventArgs e)
		{
			AddLine();
		}

		private void toolStripButton3_Click(object sender, EventArgs e)
		{
			// Any row with an ID, including the opening row's "0", is refused.
			if (dataTable1.Rows[dataTable1.SelectedRowIndex]["ID"].Value != "")
			{
				MessageBox.Show("已保存的行无法删除!");
			}
			else
			{
				int r = dataTable1.SelectedRowIndex;
				int c = dataTable1.SelectedColumnIndex;
				dataTable1.ItemSelectClear();
				dataTable1.Rows.RemoveAt(r);
				// Rows after the removed one get their Rest rebuilt from the row now above them.
				for (int i = r; i < dataTable1.Rows.Count; i++)
				{
					dataTable1.Rows[i]["Rest"].ValueAsDouble = dataTable1.Rows[i - 1]["Rest"].ValueAsDouble + dataTable1.Rows[i]["Income"].ValueAsDouble - dataTable1.Rows[i]["Outlay"].ValueAsDouble;
				}
				Statistics();
				// After deleting the last row, the selection moves up one row. For example, with 5
				// rows and r = 4, 4 rows remain and row 3 is selected.
				if (r >= dataTable1.Rows.Count)
				{
					dataTable1.ItemSelect(c, r - 1);
				}
				else
				{
					dataTable1.ItemSelect(c, r);
				}
			}
		}

		private void dataTable1_Load(object sender, EventArgs e)
		{

		}

		/// <summary>
		/// Replaces free typing with pickers for Category and Date, but only on unlocked (new)
		/// rows.
		/// </summary>
		private void dataTable1_ItemEditBeginning(object sender, Veltalix.UI.Table.TableEventArgs e)
		{
			switch (dataTable1.ColumnSubs[e.ColumnIndex].Name)
			{
				case "Category":
					if (dataTable1.Rows[e.RowIndex].ReadOnly == false)
					{
						dataTable1.EditBox.ReadOnly = true;
						dataTable1.SelectList.Items.Clear();
						using (Veltalix.Data.Tables.ClsAccountsCategory t = new Veltalix.Data.Tables.ClsAccountsCategory())
						{
							using (Veltalix.Data.OleDB db = new Veltalix.Data.OleDB())
							{
								// Fills the dropdown with the category names in code order.
								db.NewCmd("select * from [AccountsCategory] order by [code] asc");
								t.GetDatas(db.Command);
								for (int i = 0; i < t.StructureCollection.Count; i++)
									dataTable1.SelectList.Items.Add(t.StructureCollection[i].Name);
							}
						}
						dataTable1.SelectListShow();
					}
					break;
				case "Date":
					if (dataTable1.Rows[e.RowIndex].ReadOnly == false)
					{
						dataTable1.EditBox.ReadOnly = true;
						// The calendar opens on the day being shown rather than on the current
						// date.
						dataTable1.SelectDate.TodayDate = DateTime.Parse(_Date);
						dataTable1.SelectDateShow();
					}
					break;
			}
		}

		private void toolStripButton7_Click(object sender, EventArgs e)
		{
			PrintDialog pd = new PrintDialog();
			System.Drawing.Printing.PrintDocument pDoc = new System.Drawing.Printing.PrintDocument();
			pDoc.BeginPrint += new System.Drawing.Printing.PrintEventHandler(pDoc_BeginPrint);
			pDoc.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(pDoc_PrintPage);
			pd.Document = pDoc;
			if (pd.ShowDialog() == DialogResult.OK)
			{
				// The orientation is applied only after the dialog is accepted. pDoc_PrintPage
				// reads the same flag to choose the paper width.
				pDoc.DefaultPageSettings.Landscape = _PrintLandscape;
				pDoc.Print();
			}
		}

		/// <summary>
		/// Draws one page: a centred title, PrintOutput's slice of rows starting at (page − 1) ×
		/// 40, and a footer with the print time and page numbers.
		/// </summary>
		void pDoc_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
		{
			int PaperWidth = 730;
			if (_PrintLandscape == true)
				PaperWidth = 1030;
			Graphics g = e.Graphics;
			Font f = new Font("宋体", 18, FontStyle.Bold);
			// Centres the title; for example, a text width of 230 on the 730-wide portrait page
			// gives x = 20 + 250 = 270.
			g.DrawString(_PrintTitle, f, Brushes.Black, _PageLeft + (PaperWidth - g.MeasureString(_PrintTitle, f).Width) / 2, _PageTop);

			// The footer always sits below a full page of rows, even on a shorter last page.
			int y = _PageTop + 60 + dataTable1.HeadsHeight + dataTable1.UnitHeight * _PageRowCount;
			g.DrawString("于" + _PrintTime + "打印" + " 第" + _PageNow + "页 共" + _PageCount + "页", new Font("宋体", 10.5f), Brushes.Black, _PageLeft, y + 5);
			// Every page but the last passes false as PrintOutput's final argument and asks for
			// another page; the last page passes true.
			if (_PageNow < _PageCount)
			{
				dataTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), (_PageNow - 1) * _PageRowCount, _PageRowCount, dataTable1.ColumnsWidth, false);
				e.HasMorePages = true;
				_PageNow++;
			}
			else
			{
				dataTable1.PrintOutput(e.Graphics, new Point(_PageLeft, _PageTop + 60), (_PageNow - 1) * _PageRowCount, _PageRowCount, dataTable1.ColumnsWidth, true);
				e.HasMorePages = false;
			}
		}

		void pDoc_BeginPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
		{
			// Page count is the row count divided by 40, rounded up. For example, 85 rows give 2 +
			// 1 = 3 pages, 40 rows give 1, and 0 rows are forced to 1.
			_PageCount = dataTable1.Rows.Count / _PageRowCount;
			if (dataTable1.Rows.Count == 0)
				_PageCount = 1;
			if (dataTable1.Rows.Count % _PageRowCount > 0)
				_PageCount++;
			_PageNow = 1;
			// The print timestamp and title are fixed once per job, so every page shows the same
			// values.
			_PrintTime = DateTime.Now.ToString("yyyy年MM月dd日 HH时mm分ss秒");
			_PrintTitle = DateTime.Parse(_Date).ToString("yyyy年MM月dd日") + "账目明细";
		}

		private void toolStripButton6_Click(object sender, EventArgs e)
		{
			dataTable1.SendToExcel();
		}

		#region Designer

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Wires the toolbar buttons to their click handlers. It also hooks RowAdded,
		/// ItemValueChanged and ItemEditBeginning on dataTable1 to the handlers above.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JRZM));
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton8 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton5 = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButton2 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton3 = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButton6 = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButton7 = new System.Windows.Forms.ToolStripButton();
			this.label1 = new System.Windows.Forms.Label();
			this.dataTable1 = new Veltalix.UI.Table.DataTable();
			this.toolStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// toolStrip1
			// 
			this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripButton8,
            this.toolStripButton5,
            this.toolStripSeparator1,
            this.toolStripButton2,
            this.toolStripButton3,
            this.toolStripSeparator2,
            this.toolStripButton6,
            this.toolStripSeparator3,
            this.toolStripButton7});
			this.toolStrip1.Location = new System.Drawing.Point(0, 0);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Size = new System.Drawing.Size(929, 56);
			this.toolStrip1.TabIndex = 3;
			this.toolStrip1.Text = "toolStrip1";
			this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
			// 
			// toolStripButton1
			// 
			this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
			this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton1.Name = "toolStripButton1";
			this.toolStripButton1.Size = new System.Drawing.Size(36, 53);
			this.toolStripButton1.Text = "编辑";
			this.toolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButton1.Click += new System.EventHandler(this.toolStripButton1_Click);
			// 
			// toolStripButton8
			// 
			this.toolStripButton8.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton8.Image")));
			this.toolStripButton8.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton8.Name = "toolStripButton8";
			this.toolStripButton8.Size = new System.Drawing.Size(36, 53);
			this.toolStripButton8.Text = "完成";
			this.toolStripButton8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButton8.Click += new System.EventHandler(this.toolStripButton8_Click);
			// 
			// toolStripButton5
			// 
			this.toolStripButton5.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton5.Image")));
			this.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton5.Name = "toolStripButton5";
			this.toolStripButton5.Size = new System.Drawing.Size(36, 53);
			this.toolStripButton5.Text = "保存";
			this.toolStripButton5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButton5.Click += new System.EventHandler(this.toolStripButton5_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 56);
			// 
			// toolStripButton2
			// 
			this.toolStripButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton2.Image")));
			this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton2.Name = "toolStripButton2";
			this.toolStripButton2.Size = new System.Drawing.Size(48, 53);
			this.toolStripButton2.Text = "添加行";
			this.toolStripButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButton2.Click += new System.EventHandler(this.toolStripButton2_Click);
			// 
			// toolStripButton3
			// 
			this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
			this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton3.Name = "toolStripButton3";
			this.toolStripButton3.Size = new System.Drawing.Size(48, 53);
			this.toolStripButton3.Text = "删除行";
			this.toolStripButton3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
			this.toolStripButton3.Click += new System.EventHandler(this.toolStripButton3_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 56);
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
			// label1
			// 
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.label1.AutoSize = true;
			this.label1.BackColor = System.Drawing.Color.Transparent;
			this.label1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(99)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
			this.label1.Location = new System.Drawing.Point(3, 573);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(785, 48);
			this.label1.TabIndex = 5;
			this.label1.Text = "小提示：\r\n* 按方向键为确认当前输入并移动单元格焦点，左右键操作无换行功能，上下键无换" +
    "列功能\r\n* 按回车键为确认当前输入并转入下一个可编辑的单元格，如已到该行最后一个可编辑单" +
    "元格，则直接添加一行并转入新一行的第一个可编辑单元格\r\n* 合计为本期合计，并不包含前期结" +
    "转的金额";
			// 
			// dataTable1
			// 
			this.dataTable1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
						| System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.dataTable1.Location = new System.Drawing.Point(3, 59);
			this.dataTable1.Name = "dataTable1";
			this.dataTable1.ReadOnly = false;
			this.dataTable1.Size = new System.Drawing.Size(923, 511);
			this.dataTable1.TabIndex = 4;
			this.dataTable1.UnitHeight = 22;
			this.dataTable1.ItemValueChanged += new Veltalix.UI.Table.DataTable.ItemValueChangedEventHandler(this.dataTable1_ItemValueChanged);
			this.dataTable1.ItemEditBeginning += new Veltalix.UI.Table.DataTable.ItemEditBeginningEventHandler(this.dataTable1_ItemEditBeginning);
			this.dataTable1.RowAdded += new Veltalix.UI.Table.DataTable.RowAddedEventHandler(this.dataTable1_RowAdded);
			this.dataTable1.Load += new System.EventHandler(this.dataTable1_Load);
			// 
			// JRZM
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.White;
			this.Controls.Add(this.label1);
			this.Controls.Add(this.dataTable1);
			this.Controls.Add(this.toolStrip1);
			this.Name = "JRZM";
			this.Size = new System.Drawing.Size(929, 624);
			this.Load += new System.EventHandler(this.MainControl_Load);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
