/*
 * One ticket is edited here: header fields, a client pop-up lookup, an editable goods table and
 * money boxes, all driven by a toolbar. The base owns layout, the lookup, history browsing,
 * opening and the save sequence, and leaves the business work to the virtual OnBase hooks. Init
 * must run once after construction; it lets the subclass add columns and then starts a new ticket.
 * Saving calls the client, product, sell and list hooks in that order. Submitting also calls the
 * stock and account hooks and then locks the form.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Veltalix.UI.Table;
using WinTextBox = System.Windows.Forms.TextBox;

namespace Veltalix.UI.Ticket
{
    /// <summary>
    /// 单据界面：单号、日期、客户，货品表格，合计与收款；新建、历史、保存、提交。
    /// 具体单据(销售、退货、进货…)重写 OnBase... 方法。
    /// </summary>
    public class TicketBase : UserControl
    {
        /// <summary>
        /// Passed to OnBaseSaveSellList and compared when a ticket is opened, to decide whether it
        /// stays editable.
        /// </summary>
        protected const string StatusSaved = "已保存";
        protected const string StatusSubmitted = "已提交";

        protected ToolStrip toolStrip = new ToolStrip();
        protected ToolStripButton toolNew = new ToolStripButton("新建单据");
        protected ToolStripButton toolHistory = new ToolStripButton("历史单据");
        protected ToolStripButton toolSetting = new ToolStripButton("设置");
        protected ToolStripSeparator toolSettingSeparator = new ToolStripSeparator();
        protected ToolStripButton toolPrint = new ToolStripButton("打印");
        protected ToolStripSeparator toolPrintSeparator = new ToolStripSeparator();
        protected ToolStripButton toolSave = new ToolStripButton("保存");
        protected ToolStripButton toolSubmit = new ToolStripButton("提交");

        protected WinTextBox txtTicketNumber = new WinTextBox { ReadOnly = true, Width = 180 };
        protected DateTimePicker txtDateTimePicker = new DateTimePicker { Width = 130, Format = DateTimePickerFormat.Short };
        protected Label labClientName = new Label { Text = "客户:", AutoSize = true };
        protected WinTextBox txtClientName = new WinTextBox { Width = 180 };
        protected WinTextBox txtClientTel = new WinTextBox { Width = 130 };
        protected WinTextBox txtClientAddress = new WinTextBox { Width = 260 };
        protected Veltalix.UI.Table.DataTable DataTable = new Veltalix.UI.Table.DataTable { UnitHeight = 22 };
        /// <summary>
        /// Floats over the form with no Dock and stays hidden until the client name box has
        /// matches.
        /// </summary>
        protected DataTableView ClientDataTableView = new DataTableView { Visible = false };
        protected WinTextBox txtTotal = new WinTextBox { ReadOnly = true, Width = 100 };
        protected WinTextBox txtTotalFinal = new WinTextBox { Width = 100 };
        protected WinTextBox txtCash = new WinTextBox { Width = 100 };
        protected WinTextBox txtAccountsBefore = new WinTextBox { ReadOnly = true, Width = 100 };
        protected WinTextBox txtAccountsAfter = new WinTextBox { ReadOnly = true, Width = 100 };

        /// <summary>
        /// True while code fills the client boxes, so txtClientName_TextChanged does not open the
        /// pick list for those writes.
        /// </summary>
        private bool _showingClient;

        public TicketBase()
        {
            toolStrip.Items.AddRange(new ToolStripItem[] { toolNew, toolHistory, new ToolStripSeparator(), toolSetting, toolSettingSeparator,
                toolPrint, toolPrintSeparator, toolSave, toolSubmit });
            var head = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 64, Padding = new Padding(4) };
            head.Controls.AddRange(new Control[] { Caption("单号:"), txtTicketNumber, Caption("日期:"), txtDateTimePicker });
            // The flow break puts the client fields on a second line under the number and date.
            head.SetFlowBreak(txtDateTimePicker, true);
            head.Controls.AddRange(new Control[] { labClientName, txtClientName, Caption("电话:"), txtClientTel, Caption("地址:"), txtClientAddress });
            var foot = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, Padding = new Padding(4) };
            foot.Controls.AddRange(new Control[] { Caption("合计:"), txtTotal, Caption("应收:"), txtTotalFinal, Caption("实收:"), txtCash,
                Caption("前欠:"), txtAccountsBefore, Caption("结欠:"), txtAccountsAfter });
            DataTable.Dock = DockStyle.Fill;
            // Controls are added fill first and toolbar last because docking places later-added
            // controls first. The toolbar and head take the top, the foot takes the bottom, and
            // the table fills what is left.
            Controls.Add(ClientDataTableView);
            Controls.Add(DataTable);
            Controls.Add(foot);
            Controls.Add(head);
            Controls.Add(toolStrip);
            Size = new Size(1000, 600);
            BackColor = Color.White;

            // The buttons forward to hooks, except Save and Submit, which run the base's own
            // SaveTicket.
            toolNew.Click += (s, e) => OnBaseAddNewReceipt();
            toolHistory.Click += (s, e) => OnBaseHistory();
            toolSetting.Click += (s, e) => OnBaseSetting();
            toolPrint.Click += (s, e) => OnBasePrint();
            toolSave.Click += (s, e) => SaveTicket(false);
            toolSubmit.Click += (s, e) => SaveTicket(true);

            DataTable.ItemEditBeginning += (s, e) => OnBaseItemEditBeginning(e);
            DataTable.ItemValueChanged += (s, e) => OnBaseItemValueChanged(e);
            DataTable.ItemEditTextChanged += (s, e) => OnBaseItemEditTextChanged();
            // Each new row is first filled by the subclass, then the totals are recomputed.
            DataTable.RowAdded += (s, e) => { OnBaseFillNewRow(); OnBaseStatistics(); };
            DataTable.Enter += (s, e) => ClientDataTableView.Visible = false;

            txtClientName.TextChanged += txtClientName_TextChanged;
            txtClientName.KeyDown += txtClientName_KeyDown;
            ClientDataTableView.SelectConfirm += (s, e) => ChooseClient();
            // Any change to the final total, cash or previous balance recomputes the money fields,
            // in whatever way the subclass defines.
            txtTotalFinal.TextChanged += (s, e) => OnBaseStatisticsMoney();
            txtCash.TextChanged += (s, e) => OnBaseStatisticsMoney();
            txtAccountsBefore.TextChanged += (s, e) => OnBaseStatisticsMoney();
        }

        private static Label Caption(string text)
        {
            // A top margin of 6 and no right margin place each caption just before its box.
            return new Label { Text = text, AutoSize = true, Margin = new Padding(3, 6, 0, 0) };
        }

        /// <summary>单据类型，如 PT</summary>
        public string TicketType { get; set; }

        public string ConnStr { get; set; }

        /// <summary>当前单据的客户(或商户)</summary>
        protected long ClientID { get; set; }

        /// <summary>初始化：表格各列，然后开始一张新单据</summary>
        public void Init()
        {
            this.Dock = DockStyle.Fill;
            // OnBaseLoad runs before any columns exist. The base client columns are added before
            // OnBaseViewLoad, so a subclass can append more. The base columns total 120+100+160+80
            // = 460, and the list is made 17 wider than ColumnsWidth.
            OnBaseLoad();
            ClientDataTableView.View.Columns.clear();
            ClientDataTableView.View.Columns.Add("Name", "名称", 120);
            ClientDataTableView.View.Columns.Add("Tel", "电话", 100);
            ClientDataTableView.View.Columns.Add("Address", "地址", 160);
            ClientDataTableView.View.Columns.Add("Payables", "应收款", 80, HorizontalAlignment.Right);
            OnBaseViewLoad();
            ClientDataTableView.View.UpdateColumns();
            ClientDataTableView.View.Width = ClientDataTableView.View.ColumnsWidth + 17;
            DataTable.Columns.clear();
            OnBaseDataTableColumnsInit();
            DataTable.UpdateColumns();
            // Labels the first statistics cell after UpdateColumns has built the columns, then
            // starts a blank ticket.
            DataTable.Statistics[0].Value = "合计";
            OnBaseAddNewReceipt();
        }

        /// <summary>一个 SellList 中还没有的新单号：类型-日期-序号</summary>
        protected string GetNewCode(string type)
        {
            using (Veltalix.Data.Tables.SellList.ExecutionExp list = new Veltalix.Data.Tables.SellList.ExecutionExp(ConnStr))
            {
                // Example: type PT gives PT-yyyyMMdd-001, then -002, returning the first code with
                // no record, one lookup per try. Past 999 the number gets a fourth digit.
                string prefix = type + "-" + DateTime.Now.ToString("yyyyMMdd") + "-";
                for (int n = 1; ; n++)
                    if (!list.GetDataByCode(prefix + n.ToString("000"))) return prefix + n.ToString("000");
            }
        }

        /// <summary>单据可编辑</summary>
        protected void EditMode()
        {
            SetReadOnly(false);
        }

        private void SetReadOnly(bool readOnly)
        {
            DataTable.ReadOnly = readOnly;
            // Only these five boxes follow the lock; the number, total and balance boxes are
            // always read-only.
            foreach (WinTextBox t in new[] { txtClientName, txtClientTel, txtClientAddress, txtTotalFinal, txtCash }) t.ReadOnly = readOnly;
            txtDateTimePicker.Enabled = !readOnly;
            // Save and Submit are disabled together, and SaveTicket also refuses while the table
            // is read-only.
            toolSave.Enabled = toolSubmit.Enabled = !readOnly;
        }

        /// <summary>列出该类型的单据，打开选中的一张</summary>
        protected void LoadData(string type)
        {
            using (Veltalix.Data.Tables.SellList.ExecutionExp list = new Veltalix.Data.Tables.SellList.ExecutionExp(ConnStr))
            using (Form form = new Form { Text = "历史单据", Size = new Size(620, 420), StartPosition = FormStartPosition.CenterParent })
            {
                var view = new ViewTable { Dock = DockStyle.Fill, UnitHeight = 22 };
                var ok = new Button { Text = "打开", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
                form.Controls.Add(view);
                form.Controls.Add(ok);
                form.AcceptButton = ok;
                view.SelectConfirm += (s, e) => form.DialogResult = DialogResult.OK;
                view.Columns.clear();
                view.Columns.Add("Code", "单号", 160);
                view.Columns.Add("Date", "日期", 100);
                view.Columns.Add("Client", "客户", 140);
                view.Columns.Add("TotalFinal", "金额", 90, HorizontalAlignment.Right);
                view.Columns.Add("Status", "状态", 70);
                view.UpdateColumns();
                view.StatisticsVisible = false;
                view.Rows.Clear();
                list.GetDatas();
                // Only codes starting with the type and a dash are listed, in reverse of the order
                // GetDatas loaded them.
                foreach (var t in list.StructureCollection.Cast<Veltalix.Data.Tables.SellList.Structure>().Where(t => t.Code.StartsWith(type + "-")).Reverse())
                {
                    view.Rows.Add();
                    Row r = view.Rows[view.Rows.Count - 1];
                    r["Code"].Value = t.Code;
                    r["Date"].Value = t.Date;
                    // Each row looks up its client name separately, one query per ticket.
                    r["Client"].Value = ClientNameOf((long)t.ClientID);
                    r["TotalFinal"].Value = Veltalix.Double.Source(t.TotalFinal).toMoney;
                    r["Status"].Value = t.Status;
                }
                // The ticket opens only when the dialog ends with OK and a row is selected; both
                // the button and SelectConfirm give OK.
                if (form.ShowDialog(this) == DialogResult.OK && view.SelectedRowIndex >= 0)
                    OpenTicket(view.Rows[view.SelectedRowIndex]["Code"].Value);
            }
        }

        /// <summary>打开一张单据：单据头、客户，明细由 OnBaseSellLoad 读取</summary>
        private void OpenTicket(string code)
        {
            using (Veltalix.Data.Tables.SellList.ExecutionExp list = new Veltalix.Data.Tables.SellList.ExecutionExp(ConnStr))
            {
                // An unknown code leaves the form unchanged.
                if (!list.GetDataByCode(code)) return;
                var t = list.Structure;
                // EditMode runs first so the boxes are writable while being filled; a submitted
                // ticket is locked again at the end.
                EditMode();
                txtTicketNumber.Text = t.Code;
                // The stored date string is parsed with the current culture; text that is not a
                // date throws here.
                txtDateTimePicker.Value = DateTime.Parse(t.Date);
                _showingClient = true;
                // The client boxes are cleared first, so an ID with no name shows empty boxes
                // rather than the previous ticket's client.
                txtClientName.Text = txtClientTel.Text = txtClientAddress.Text = "";
                ClientID = (long)t.ClientID;
                string name = ClientNameOf(ClientID);
                if (name != "") BaseShowClient(name);
                _showingClient = false;
                // The saved amounts are written after OnBaseSellLoad, so they are what is shown
                // even if the line hooks changed these boxes.
                OnBaseSellLoad(code);
                txtTotalFinal.Text = Veltalix.Double.Source(t.TotalFinal).toMoney;
                txtAccountsBefore.Text = Veltalix.Double.Source(t.AccountsBefore).toMoney;
                txtCash.Text = Veltalix.Double.Source(t.Cash).toMoney;
                if (t.Status == StatusSubmitted) SetReadOnly(true);
            }
        }

        /// <summary>客户(进货单据为商户)的名称</summary>
        private string ClientNameOf(long id)
        {
            // ID 0 means no client and gives an empty name. JH and JT tickets look names up in
            // Dealer; all others use Client.
            if (id == 0) return "";
            if (TicketType == "JH" || TicketType == "JT")
                using (Veltalix.Data.Tables.Dealer.ExecutionExp dealer = new Veltalix.Data.Tables.Dealer.ExecutionExp(ConnStr))
                    return dealer.GetDataByID(id) ? dealer.Structure.Name : "";
            using (Veltalix.Data.Tables.Client.ExecutionExp client = new Veltalix.Data.Tables.Client.ExecutionExp(ConnStr))
                return client.GetDataByID(id) ? client.Structure.Name : "";
        }

        /// <summary>显示客户信息：电话、地址、前欠</summary>
        protected virtual void BaseShowClient(string ClientName)
        {
            // Virtual, so a subclass can replace the lookup. A name that GetDataByName does not
            // find leaves the boxes and ClientID unchanged.
            using (Veltalix.Data.Tables.Client.ExecutionExp client = new Veltalix.Data.Tables.Client.ExecutionExp(ConnStr))
            {
                if (client.GetDataByName(ClientName))
                {
                    txtClientName.Text = client.Structure.Name;
                    txtClientTel.Text = client.Structure.Tel;
                    txtClientAddress.Text = client.Structure.Address;
                    // The previous balance comes from the client's Payables; setting it also fires
                    // OnBaseStatisticsMoney.
                    txtAccountsBefore.Text = Veltalix.Double.Source(client.Structure.Payables).toMoney;
                    ClientID = client.Structure.ID;
                }
            }
        }

        private void txtClientName_TextChanged(object sender, EventArgs e)
        {
            // Skipped while code fills the box or while the ticket is locked.
            if (_showingClient || txtClientName.ReadOnly) return;
            if (txtClientName.Text.Trim() == "") { ClientDataTableView.Visible = false; return; }
            OnBaseUpdateClient();
            // Places the list under the name box, using the parent panel's offset plus the box's
            // own position within that panel.
            ClientDataTableView.Location = new Point(txtClientName.Parent.Left + txtClientName.Left, txtClientName.Parent.Top + txtClientName.Bottom);
            ClientDataTableView.Visible = ClientDataTableView.View.Rows.Count > 0;
            ClientDataTableView.BringToFront();
            // The first row is preselected so Enter picks it at once.
            if (ClientDataTableView.Visible) ClientDataTableView.View.ItemSelect(0, 0);
        }

        private void txtClientName_KeyDown(object sender, KeyEventArgs e)
        {
            if (!ClientDataTableView.Visible) return;
            ViewTable view = ClientDataTableView.View;
            // Up and Down move the selection within bounds and Enter picks; any other key returns
            // before suppression and reaches the box unchanged.
            if (e.KeyCode == Keys.Down && view.SelectedRowIndex < view.Rows.Count - 1) view.ItemSelect(0, view.SelectedRowIndex + 1);
            else if (e.KeyCode == Keys.Up && view.SelectedRowIndex > 0) view.ItemSelect(0, view.SelectedRowIndex - 1);
            else if (e.KeyCode == Keys.Enter) ChooseClient();
            else return;
            // Handled keys are suppressed so they do not also reach the text box.
            e.SuppressKeyPress = true;
        }

        /// <summary>选中客户列表中的一行</summary>
        private void ChooseClient()
        {
            ViewTable view = ClientDataTableView.View;
            // The list is hidden before the check, so a confirm with no selection only closes it.
            ClientDataTableView.Visible = false;
            if (view.SelectedRowIndex < 0) return;
            _showingClient = true;
            BaseShowClient(view.Rows[view.SelectedRowIndex]["Name"].Value);
            _showingClient = false;
        }

        /// <summary>保存单据；提交时还记入库存和账目，之后单据不能再修改</summary>
        private void SaveTicket(bool submit)
        {
            // A locked ticket is never saved again.
            if (DataTable.ReadOnly) return;
            DataTable.ItemSelectClear();
            string name = txtClientName.Text.Trim();
            // An empty name saves the ticket with ClientID 0; otherwise OnBaseSaveClient gets the
            // trimmed fields and may set ClientID.
            if (name == "")
                ClientID = 0;
            else
                OnBaseSaveClient(name, txtClientTel.Text.Trim(), txtClientAddress.Text.Trim());
            OnBaseSaveProduct();
            OnBaseSaveSell();
            // A plain save stops after the list hook, so stock and accounts change only on submit.
            OnBaseSaveSellList(submit ? StatusSubmitted : StatusSaved);
            if (!submit) return;
            OnBaseSaveStock();
            OnBaseSaveAccounts();
            OnBaseSaveClientAccounts();
            // The form is locked after submit. It also opens locked later if the list hook stored
            // StatusSubmitted.
            SetReadOnly(true);
        }

        protected virtual void OnBaseLoad() { }
        protected virtual void OnBaseViewLoad() { }
        protected virtual void OnBaseDataTableColumnsInit() { }
        /// <summary>
        /// The only hook with base behavior: a new ticket starts with no client. An override that
        /// does not call the base keeps the previous ClientID.
        /// </summary>
        protected virtual void OnBaseAddNewReceipt() { ClientID = 0; }
        protected virtual void OnBaseAddLine() { }
        protected virtual void OnBaseFillNewRow() { }
        protected virtual void OnBaseHistory() { }
        protected virtual void OnBaseSetting() { }
        protected virtual void OnBasePrint() { }
        protected virtual void OnBaseItemEditBeginning(TableEventArgs e) { }
        protected virtual void OnBaseItemValueChanged(TableEventArgs e) { }
        protected virtual void OnBaseItemEditTextChanged() { }
        protected virtual void OnBaseStatistics() { }
        protected virtual void OnBaseStatisticsMoney() { }
        protected virtual void OnBaseUpdateClient() { }
        protected virtual void OnBaseSellLoad(string code) { }
        protected virtual void OnBaseSaveClient(string ClientName, string ClientTel, string ClientAddress) { }
        protected virtual void OnBaseSaveProduct() { }
        protected virtual void OnBaseSaveSell() { }
        protected virtual void OnBaseSaveSellList(string Status) { }
        protected virtual void OnBaseSaveStock() { }
        protected virtual void OnBaseSaveAccounts() { }
        protected virtual void OnBaseSaveClientAccounts() { }
    }
}
