/*
 * The client list: every client from Client, or those a key finds, in a grid. Settle (or a
 * double-click) opens StockDialog, the settlement of the selected client; the list is read again
 * after OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Veltalix.UI.Table;

namespace Veltalix.UI.Tiles.Client
{
    /// <summary>
    /// 客户列表
    /// </summary>
    public class KHLB : UserControl
    {
        private readonly ToolStrip toolStrip1 = new ToolStrip();
        private readonly ToolStripTextBox txtKey = new ToolStripTextBox { Name = "txtKey", Width = 160 };
        private readonly ToolStripButton btnSearch = new ToolStripButton("查找") { Name = "btnSearch" };
        private readonly ToolStripButton btnSettle = new ToolStripButton("账目结算") { Name = "btnSettle" };
        private readonly ViewTable viewTable1 = new ViewTable { Name = "viewTable1", UnitHeight = 22 };

        public KHLB()
        {
            Size = new Size(886, 533); // before the grid is anchored in it
            txtKey.TextBox.MinimumSize = new Size(160, 0); // Mono lays a ToolStripTextBox out at its box's preferred width
            toolStrip1.Items.AddRange(new ToolStripItem[] { new ToolStripLabel("关键字:"), txtKey, btnSearch, new ToolStripSeparator(), btnSettle });
            // 30 pixels down clears the toolstrip; 880x500 inside 886x533 leaves 3-pixel margins
            // at the sides and bottom, which the four anchors keep on resize.
            viewTable1.Location = new Point(3, 30);
            viewTable1.Size = new Size(880, 500);
            viewTable1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            Controls.Add(viewTable1);
            Controls.Add(toolStrip1);
            btnSearch.Click += (s, e) => LoadData();
            // Enter in the key box runs the same search as the button.
            txtKey.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) LoadData(); };
            btnSettle.Click += btnSettle_Click;
            // The grid's SelectConfirm opens the settlement on the same path as the button.
            viewTable1.SelectConfirm += (s, e) => btnSettle_Click(s, e);
        }

        public string ConnStr { get; set; }

        public void Init()
        {
            this.Dock = DockStyle.Fill;
            // Columns are rebuilt on each Init, so a repeated call does not duplicate them.
            viewTable1.Columns.clear();
            viewTable1.Columns.Add("Name", "名称", 160);
            viewTable1.Columns.Add("Tel", "电话", 120);
            viewTable1.Columns.Add("Address", "地址", 200);
            viewTable1.Columns.Add("Company", "公司", 160);
            // Only Payables gets the extra true argument, and it is the column LoadData sums into
            // the statistics row.
            viewTable1.Columns.Add("Payables", "应收款", 100, true);
            // The hidden ID holds each client's key, which btnSettle_Click reads from the selected
            // row.
            viewTable1.Columns.Add("ID", "隐藏的索引", 100);
            viewTable1.Columns["ID"].Visible = false;
            viewTable1.UpdateColumns();
            // The first statistics cell labels the totals row.
            viewTable1.Statistics[0].Value = "合计";
            LoadData();
        }

        public void Destroy()
        {
        }

        private void LoadData()
        {
            // Rows, selection and the Payables total are reset, so the total is rebuilt only from
            // the rows read below.
            viewTable1.Rows.Clear();
            viewTable1.ItemSelectClear();
            viewTable1.Statistics["Payables"].ValueAsDouble = 0;
            using (Veltalix.Data.Tables.Client.ExecutionExp exp = new Veltalix.Data.Tables.Client.ExecutionExp(ConnStr))
            {
                // A blank or whitespace-only key lists all clients; otherwise the trimmed key goes
                // to the key search.
                if (txtKey.Text.Trim() == "")
                    exp.GetDatas();
                else
                    exp.GetDatasByKey(txtKey.Text.Trim());
                for (int i = 0; i < exp.StructureCollection.Count; i++)
                {
                    viewTable1.Rows.Add();
                    // Rows.Add takes no values, so the new row is fetched as the last one and
                    // filled cell by cell.
                    Row r = viewTable1.Rows[viewTable1.Rows.Count - 1];
                    r["Name"].Value = exp.StructureCollection[i].Name;
                    r["Tel"].Value = exp.StructureCollection[i].Tel;
                    r["Address"].Value = exp.StructureCollection[i].Address;
                    r["Company"].Value = exp.StructureCollection[i].Company;
                    r["Payables"].ValueAsDouble = exp.StructureCollection[i].Payables;
                    r["ID"].ValueAsLong = exp.StructureCollection[i].ID;
                    // Running sum: payables of 120.5 and 79.5 leave the total at 200.
                    viewTable1.Statistics["Payables"].ValueAsDouble += exp.StructureCollection[i].Payables;
                }
            }
            // Runs after the data object is disposed, once every row has been copied.
            viewTable1.Refresh();
        }

        private void btnSettle_Click(object sender, EventArgs e)
        {
            // A negative SelectedRowIndex means no row is selected, and nothing happens.
            if (viewTable1.SelectedRowIndex < 0) return;
            using (StockDialog dialog = new StockDialog())
            {
                dialog.ConnStr = ConnStr;
                dialog.Init(viewTable1.Rows[viewTable1.SelectedRowIndex]["ID"].ValueAsLong);
                // Only OK reloads the list to show the settled balances; any other result leaves
                // it as it was.
                if (dialog.ShowDialog() == DialogResult.OK) LoadData();
            }
        }
    }
}
