/*
 * Drives a purchase-return ticket form ("JT" tickets): a grid of product lines plus client, cash
 * and balance fields, with lookup dropdowns and the database writes for each save step. Editing a
 * grid cell triggers lookups that fill a shared dropdown view (product search while typing a name,
 * recent prices when entering a price), and value changes recompute line totals and the ticket
 * subtotal. The save steps share the grid, the text boxes and ClientID: OnBaseSaveClient sets
 * ClientID, and OnBaseSaveProduct fills ProductID for new names. The other save steps read
 * ClientID, and they write only the rows that have a ProductID. Stock changes are recorded as
 * outgoing quantities and then recomputed, and cash or balance differences go to the general
 * ledger and the dealer ledger.
 */
using System;
using System.Windows.Forms;
using Veltalix;
using Veltalix.UI.Table;
using Veltalix.UI.Ticket;
using Veltalix.Data;
using Veltalix.Data.Tables;
using WELVIREL.Word;
namespace Veltalix.UI.Tiles.Purchase
{
    /// <summary>
    /// 进货退货单
    /// </summary>
    public class JHTH : TicketBase  
    {        
        /// <summary>
        /// 主菜单
        /// </summary>
        private Main _MainTiles;
        /// <summary>
        /// 主菜单
        /// </summary>
        public Main MainTiles { set { _MainTiles = value; } }
       
        /// <summary>
        /// 单据载入
        /// </summary>
        protected override void OnBaseLoad() 
        {
            // The ticket code prefix used by GetNewCode and LoadData; it must be set before
            // OnBaseAddNewReceipt or OnBaseHistory run, and it matches the 'JT-%' pattern searched
            // in UpdatePrice.
            TicketType = "JT"; //进货退货    
        }

        /// <summary>
        /// 增加一行
        /// </summary>
        protected override void OnBaseAddLine()
        {
            // Appends an empty row, gives it the next sequence number, recounts the subtotals and
            // puts the cursor on the new row's Number cell as if reached by a key press.
            base.OnBaseAddLine();
            DataTable.Rows.Add();
            // Must follow Rows.Add, because OnBaseFillNewRow numbers the last row by the current
            // row count.
            OnBaseFillNewRow();
            OnBaseStatistics();
            DataTable.ItemSelect("Number", DataTable.Rows.Count - 1, TableEventArgs.EventFromType.KeyPress);
        }

        /// <summary>
        /// 增加一张新单
        /// </summary>
        protected override void OnBaseAddNewReceipt()
        {
            // Resets every header field and the grid for a fresh ticket, then takes a new code for
            // the current TicketType.
            base.OnBaseAddNewReceipt();
            DataTable.ItemSelectClear();
            DataTable.Rows.Clear();
            txtTicketNumber.Text = GetNewCode(TicketType);
            txtClientName.Text = "";
            txtClientTel.Text = "";
            txtClientAddress.Text = "";
            txtAccountsBefore.Text = "0.00";
            txtTotal.Text = "0.00";
            txtTotalFinal.Text = "0.00";
            txtCash.Text = "";
            txtAccountsAfter.Text = "0.00";
            txtDateTimePicker.Value = DateTime.Now;
            labClientName.Text = "商户:";
            // Switches to edit mode before the first row is added, so the new ticket always opens
            // with one editable, numbered line.
            EditMode();
            OnBaseAddLine();
        }
        /// <summary>
        /// DataTable 的列定义样式初始化
        /// </summary>
        protected override void OnBaseDataTableColumnsInit()
        {
            // Defines the grid: seven visible columns plus hidden ProductPrice, ProductID and
            // SellPrice, which carry lookup results that the save steps read.
            base.OnBaseDataTableColumnsInit();
            DataTable.Columns.Add("Number", "序号", 60);
            DataTable.Columns.Add("ProductName", "名称", 280);
            DataTable.Columns.Add("Amount", "数量", 80);
            DataTable.Columns.Add("Unit", "单位", 80);
            DataTable.Columns.Add("Price", "价格", 80);
            DataTable.Columns.Add("Total", "金额", 100);
            DataTable.Columns.Add("Remarks", "备注", 150);
            DataTable.Columns.Add("ProductPrice", "隐藏的原价", 80);            
            DataTable.Columns.Add("ProductID", "隐藏的索引", 100);
            DataTable.Columns.Add("SellPrice", "销售价格", 80);

            DataTable.Columns["Amount"].Align = HorizontalAlignment.Right;
            DataTable.Columns["Price"].Align = HorizontalAlignment.Right;
            DataTable.Columns["Total"].Align = HorizontalAlignment.Right;
            DataTable.Columns["ProductID"].Visible = false;
            DataTable.Columns["ProductPrice"].Visible = false;
            DataTable.Columns["SellPrice"].Visible = false;
            // Sets the cell order when an edit is confirmed: Amount goes to Price, and Price and
            // Remarks go back to ProductName, so entry cycles through name, quantity and price
            // without touching Total.
            DataTable.Columns["Amount"].NextEditColumn = "Price";
            DataTable.Columns["Price"].NextEditColumn = "ProductName";            
            DataTable.Columns["Remarks"].NextEditColumn = "ProductName";
            // Number and Total are read-only, because OnBaseFillNewRow and OnBaseItemValueChanged
            // compute them.
            DataTable.Columns["Number"].ReadOnly = true;
            DataTable.Columns["Total"].ReadOnly = true;
            
            // Settings, print and save are hidden, so for this ticket type the submit button,
            // relabelled "确认退货", is the only save action on the toolbar.
            toolSetting.Visible = false;
            toolSettingSeparator.Visible = false;
            toolPrint.Visible = false;
            toolPrintSeparator.Visible = false;
            toolSave.Visible = false;
            toolSubmit.Text = "确认退货";
        }

        /// <summary>
        /// 填写新增行的默认信息
        /// </summary>
        protected override void OnBaseFillNewRow()
        {
            // Numbers the last row one-based from the row count; for example, the third row added
            // gets Number 3.
            base.OnBaseFillNewRow();
            int i = DataTable.Rows.Count - 1;
            DataTable.Rows[i]["Number"].ValueAsLong = i + 1;
        }

        /// <summary>
        /// 查看所选客户的历史账记
        /// </summary>
        protected override void OnBaseHistory()
        {
            // Opens the ticket history filtered by this form's TicketType.
            base.OnBaseHistory();
            LoadData(TicketType);
        }

        /// <summary>
        /// 开始编辑item事件
        /// </summary>
        protected override void OnBaseItemEditBeginning(TableEventArgs e)
        {
            // Reconfigures the single shared dropdown view for the column being edited, since the
            // product-name and price lookups need different columns; nothing happens when the grid
            // or the row is read-only.
            base.OnBaseItemEditBeginning(e);
            if (!DataTable.ReadOnly)
            {
                switch (DataTable.ColumnSubs[e.ColumnIndex].Name)
                {
                    // Only prepares the columns here; the rows are filled and the view shown by
                    // OnBaseItemEditTextChanged as the user types.
                    case "ProductName":
                        if (!DataTable.Rows[e.RowIndex].ReadOnly)
                        {
                            string ProductName = DataTable.Rows[e.RowIndex][DataTable.ColumnSubs[e.ColumnIndex].Name].Value;
                            DataTable.ViewTable.ItemSelectClear();
                            DataTable.ViewTable.Rows.Clear();
                            DataTable.ViewTable.Columns.clear();
                            DataTable.ViewTable.Columns.Add("Name", "名称", 150);
                            DataTable.ViewTable.Columns.Add("Belong", "类别", 100);
                            DataTable.ViewTable.Columns.Add("Unit", "单位", 60);
                            DataTable.ViewTable.Columns.Add("Price", "价格", 60, HorizontalAlignment.Right);
                            DataTable.ViewTable.Columns.Add("Stock", "库存", 60, HorizontalAlignment.Right);
                            DataTable.ViewTable.UpdateColumns();
                        }
                        break;
                    // Shows up to five earlier JH/JT lines for this client and the product in the
                    // row, so a previous supply price can be picked.
                    case "Price":
                        if (!DataTable.Rows[e.RowIndex].ReadOnly)
                        {
                            string ProductName = DataTable.Rows[e.RowIndex]["ProductName"].Value;
                            DataTable.ViewTable.ItemSelectClear();
                            DataTable.ViewTable.Rows.Clear();
                            DataTable.ViewTable.Columns.clear();                                                       
                            DataTable.ViewTable.Columns.Add("Price", "价格", 60, HorizontalAlignment.Right);
                            DataTable.ViewTable.Columns.Add("Code", "单号", 150, HorizontalAlignment.Center);
                            DataTable.ViewTable.Columns.Add("Date", "日期", 100, HorizontalAlignment.Center);
                            DataTable.ViewTable.Columns.Add("Amount", "数量", 60, HorizontalAlignment.Right);                            
                            DataTable.ViewTable.UpdateColumns();
                            DataTable.ViewTable.Refresh();
                            // Width is the sum of the column widths plus a fixed 17, so it must be
                            // set after UpdateColumns and Refresh.
                            DataTable.ViewTable.Width = DataTable.ViewTable.ColumnsWidth + 17;                 

                            // UpdatePrice clears the rows again and reads ClientID, so the client
                            // must already be chosen for the history to match.
                            UpdatePrice(ProductName);
                            DataTable.SelectViewShow();
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// 更新产品名
        /// </summary>
        private void UpdateProductName(string ProductName)
        {
            // Appends one dropdown row per product that GetDatasByKey finds for the typed text;
            // the caller clears the rows first, so results do not pile up between keystrokes.
            using (Data.Tables.Product.ExecutionExp product = new Data.Tables.Product.ExecutionExp(ConnStr))
            {
                product.GetDatasByKey(ProductName);
                for (int i = 0; i < product.StructureCollection.Count; i++)
                {
                    DataTable.ViewTable.Rows.Add();
                    Row r = DataTable.ViewTable.Rows[DataTable.ViewTable.Rows.Count - 1];
                    r["Name"].Value = product.StructureCollection[i].Name;
                    r["Belong"].Value = product.StructureCollection[i]["BelongName"];
                    r["Unit"].Value = product.StructureCollection[i].Unit;
                    // The dropdown's Price column shows the purchase price, not the selling price.
                    r["Price"].ValueAsDouble = product.StructureCollection[i].PurchasePrice;
                    r["Stock"].ValueAsDouble = product.StructureCollection[i].Stock;
                }
            }
        }

        /// <summary>
        /// 更新客户的历史供货价格
        /// </summary>
        /// <param name="ProductName"></param>
        private void UpdatePrice(string ProductName)
        {
            // Fills the price dropdown with the most recent lines, up to five, ordered by
            // descending Sell ID, that belong to JH- or JT- tickets of the current ClientID for
            // the given product name.
            DataTable.ViewTable.Rows.Clear();

            using (OleDB db = new OleDB())
            {
                db.setConn(ConnStr);
                long iClientID = ClientID;
                // The ClassAccessValue wrapper's Value is what gets spliced into the query text in
                // place of the raw product name.
                string iProductName = new ClassAccessValue(ProductName).Value;
                // The join to SellList supplies each line's ticket date; the TOP 5 combined with
                // ORDER BY ID DESC picks the newest lines.
                db.NewCmd("select Top 5 [Sell].*,[SellList].[Date] from [Sell],[SellList] where [Sell].[SellCode]=[SellList].[Code] and ClientID=" + iClientID + " and ProductName=" + iProductName + " and ([Sell].[SellCode] like 'JH-%' or [Sell].[SellCode] like 'JT-%') order by [Sell].[ID] desc");
                db.ExecuteReader();
                while (db.DataReader.Read())
                {
                    DataTable.ViewTable.Rows.Add();
                    Row r = DataTable.ViewTable.Rows[DataTable.ViewTable.Rows.Count - 1];
                    r["Price"].Value = db.DataReader["Price"].ToString();
                    r["Code"].Value = db.DataReader["SellCode"].ToString();                    
                    r["Amount"].ValueAsDouble = Veltalix.String.Source(db.DataReader["Amount"].ToString()).toDouble;
                    r["Date"].Value = db.DataReader["Date"].ToString();
                }
            }

        }

        /// <summary>
        /// EditBox的值变化
        /// </summary>
        protected override void OnBaseItemEditTextChanged()
        {
            // Runs on each change of the edit box text; only a ProductName cell in an editable row
            // triggers a new product search.
            base.OnBaseItemEditTextChanged();
            if (DataTable.SelectedColumnIndex >= 0 && DataTable.SelectedRowIndex >= 0)
            {
                switch (DataTable.ColumnSubs[DataTable.SelectedColumnIndex].Name)
                {
                    case "ProductName":
                        if (!DataTable.Rows[DataTable.SelectedRowIndex].ReadOnly)
                        {
                            DataTable.ViewTable.ItemSelectClear();
                            DataTable.ViewTable.Rows.Clear();
                            // Searches by the live edit box text rather than the cell value, which
                            // is not updated until the edit is committed.
                            string strValue = DataTable.EditBox.Text;
                            UpdateProductName(strValue);
                            // Preselects the first match when there is one, so confirming takes
                            // it; with no matches nothing is selected and the empty view is still
                            // shown.
                            if (DataTable.ViewTable.Rows.Count > 0)
                            {
                                DataTable.ViewTable.ItemSelect(0, 0, TableEventArgs.EventFromType.KeyPress);
                            }
                            DataTable.ViewTable.Refresh();
                            DataTable.ViewTable.Width = DataTable.ViewTable.ColumnsWidth + 17;
                            DataTable.SelectViewShow();
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// 主窗口中的一些数据变更
        /// </summary>
        protected override void OnBaseItemValueChanged(TableEventArgs e)
        {
            // Recomputes the dependent cells after a committed edit, then refreshes the subtotals
            // through OnBaseStatistics.
            base.OnBaseItemValueChanged(e);
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0)
            {
                switch (DataTable.ColumnSubs[e.ColumnIndex].Name)
                {
                    case "ProductName":
                        if (!DataTable.Rows[e.RowIndex].ReadOnly)
                        {
                            Row r = DataTable.Rows[e.RowIndex];
                            // ProductID is cleared first, so a name with no exact product match
                            // leaves it empty; OnBaseSaveProduct then creates that product, while
                            // the Sell and stock saves skip rows whose ID is still zero.
                            r["ProductID"].Value = "";
                            using (Data.Tables.Product.ExecutionExp product = new Veltalix.Data.Tables.Product.ExecutionExp(ConnStr))
                            {
                                string strValue = r[DataTable.ColumnSubs[e.ColumnIndex].Name].Value;
                                product.GetDataByName(strValue);
                                // GetDataByName signals "not found" with an empty Name, so the
                                // unit, prices and total are only filled in for a known product.
                                if (product.Structure.Name != "")
                                {
                                    r["ProductID"].ValueAsLong = product.Structure.ID;
                                    r["Unit"].Value = product.Structure.Unit;                                   
                                    // The purchase price is copied into the hidden ProductPrice,
                                    // then into Price and SellPrice, each formatted as money; for
                                    // example, purchase price 12.5 gives "12.50" in all three, and
                                    // with Amount 3 the Total becomes 37.50.
                                    r["ProductPrice"].Value = ((Veltalix.Double)product.Structure.PurchasePrice).toMoney;
                                    r["Price"].Value = Veltalix.Double.Source(r["ProductPrice"].ValueAsDouble).toMoney;
                                    r["SellPrice"].Value = Veltalix.Double.Source(r["Price"].ValueAsDouble).toMoney;
                                    r["Total"].Value = Veltalix.Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;
                                    OnBaseStatistics();
                                }
                            }
                        }
                        break;
                    // Changing Price or Amount recomputes only that row's Total as Amount × Price
                    // in money format, then the subtotals; for example, 4 × 2.25 gives 9.00.
                    case "Price":
                        if (!DataTable.Rows[e.RowIndex].ReadOnly)
                        {
                            Row r = DataTable.Rows[e.RowIndex];
                            r["Total"].Value = Veltalix.Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;                           
                            OnBaseStatistics();
                        }
                        break;
                    case "Amount":
                        if (!DataTable.Rows[e.RowIndex].ReadOnly)
                        {
                            Row r = DataTable.Rows[e.RowIndex];
                            r["Total"].Value = Veltalix.Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;                           
                            OnBaseStatistics();
                        }
                        break;
                }
            }

        }

        /// <summary>
        /// 打印
        /// </summary>
        protected override void OnBasePrint()
        {
            // Printing adds nothing beyond the base behaviour, and the print button is hidden in
            // OnBaseDataTableColumnsInit.
            base.OnBasePrint();
        }


        /// <summary>
        /// 保存帐目
        /// </summary>
        protected override void OnBaseSaveAccounts()
        {
            // Writes one income entry to the general ledger for the cash on this return, and only
            // when that cash parses to a non-zero value.
            base.OnBaseSaveAccounts();
            string ClientName = txtClientName.Text.Trim();

            // An empty client name is recorded as "散户" in the summary text.
            if (ClientName == "") ClientName = "散户";
            string Receipt = txtTicketNumber.Text.Trim();
            string Summary = "退货给[" + ClientName + "]";

            // The summary names only the first product and appends "等" when there are more rows;
            // for example, two rows starting with "A" give "退货给[B],A等" for client B.
            if (DataTable.Rows.Count > 0) Summary += "," + DataTable.Rows[0]["ProductName"].Value;
            if (DataTable.Rows.Count > 1) Summary += "等";
            double Cash = Veltalix.String.Source(txtCash.Text.Trim()).toDouble;
            if (Cash != 0)
            {
                using (Data.Tables.Accounts.ExecutionExp accounts = new Data.Tables.Accounts.ExecutionExp(ConnStr))
                {
                    // The amount is booked as Income with Outlay 0 under the category "主营业务成本",
                    // dated from the picker and time-stamped with the current time.
                    accounts.Structure.Category = "主营业务成本";
                    accounts.Structure.Date = Veltalix.Time.Source(txtDateTimePicker.Value).toCommonFormatDateString;
                    accounts.Structure.Income = Cash;
                    accounts.Structure.Outlay = 0;
                    accounts.Structure.Receipt = Receipt;
                    accounts.Structure.Remarks = "";
                    accounts.Structure.Summary = Summary;
                    accounts.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                    accounts.Add();
                }
            }
        }

        /// <summary>
        /// 保存客户信息
        /// </summary>
        protected override void OnBaseSaveClient(string ClientName, string ClientTel, string ClientAddress)
        {
            // Finds the dealer by exact name or creates it, and in both cases sets ClientID, which
            // the sell list, dealer ledger and price history then use.
            using (Data.Tables.Dealer.ExecutionExp dealer = new Data.Tables.Dealer.ExecutionExp(ConnStr))
            {
                dealer.GetDataByName(ClientName);
                // An empty Name after GetDataByName means no dealer was found.
                if (dealer.Structure.Name == "")
                {
                    dealer.Structure.Name = ClientName;
                    dealer.Structure.Tel = ClientTel;
                    dealer.Structure.Address = ClientAddress;
                    dealer.Structure.Payables = 0;
                    dealer.Add();
                    // Reads the new record back after Add, because its ID is only known once it is
                    // stored.
                    dealer.GetDataByName(ClientName);
                    ClientID = dealer.Structure.ID;
                }
                else
                {
                    ClientID = dealer.Structure.ID;
                    // An existing dealer is written back only when the phone or address differs,
                    // and only those two fields are changed.
                    if (dealer.Structure.Tel != ClientTel || dealer.Structure.Address != ClientAddress)
                    {
                        dealer.Structure.Tel = ClientTel;
                        dealer.Structure.Address = ClientAddress;
                        dealer.UpdateByID();
                    }
                }
            }
        }
        /// <summary>
        /// 保存往来帐目
        /// </summary>
        protected override void OnBaseSaveClientAccounts()
        {
            // Records the gap between the final total and the cash in the dealer ledger; when they
            // are equal, nothing is written and the payables are not recalculated.
            base.OnBaseSaveClientAccounts();
            double Total = Veltalix.String.Source(txtTotalFinal.Text.Trim()).toDouble;
            double Cash = Veltalix.String.Source(txtCash.Text.Trim()).toDouble;        
            string ClientName = txtClientName.Text.Trim();
            if (ClientName == "") ClientName = "散户";
            string Receipt = txtTicketNumber.Text.Trim();
            string Summary = "退货给[" + ClientName + "]";
            if (DataTable.Rows.Count > 0) Summary += "," + DataTable.Rows[0]["ProductName"].Value;
            if (DataTable.Rows.Count > 1) Summary += "等";
            if (Total != Cash)
            {
                using (Data.Tables.DealerAccounts.Execution dealerAccounts = new Data.Tables.DealerAccounts.Execution(ConnStr))
                {
                    dealerAccounts.Structure.ClientID = ClientID;
                    dealerAccounts.Structure.Date = Veltalix.Time.Source(txtDateTimePicker.Value).toCommonFormatDateString;

                    // The difference always goes into exactly one non-negative field: total 300
                    // with cash 100 gives Paid 200 and Payables 0, while total 100 with cash 300
                    // gives Paid 0 and Payables 200.
                    if (Total > Cash)
                    {
                        dealerAccounts.Structure.Paid = Total - Cash;
                        dealerAccounts.Structure.Payables = 0;
                    }
                    else
                    {
                        dealerAccounts.Structure.Paid = 0;
                        dealerAccounts.Structure.Payables = Cash - Total;
                    }


                    dealerAccounts.Structure.Receipt = Receipt;
                    dealerAccounts.Structure.Remarks = "";
                    dealerAccounts.Structure.Summary = Summary;
                    dealerAccounts.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                    dealerAccounts.Add();
                }
                //更新客户应付款
                using (Data.Tables.Dealer.ExecutionExp dealer = new Data.Tables.Dealer.ExecutionExp(ConnStr))
                {
                    // Recomputes the dealer's stored payables from its ledger entries, so it must
                    // run after the dealerAccounts.Add above.
                    dealer.PayablesRecalculatedByID(ClientID);
                }

            }
        }

        /// <summary>
        /// 保存产品名称
        /// </summary>
        protected override void OnBaseSaveProduct()
        {
            // Makes sure every named row has a ProductID, creating a product for a name not yet in
            // the catalogue; rows that already have an ID, or that have no name, are left as they
            // are.
            base.OnBaseSaveProduct();
            for (int i = 0; i < DataTable.Rows.Count; i++)
            {
                //如果产品索引为空，则按名称查找原有产品，找不到就保存为新产品
                Row r = DataTable.Rows[i];
                string ID = r["ProductID"].Value;
                string Name = r["ProductName"].Value;
                SimpTradPinYin pinYin = new SimpTradPinYin();

                if (ID == "" && Name != "")
                {
                    using (Data.Tables.Product.ExecutionExp product = new Data.Tables.Product.ExecutionExp(ConnStr))
                    {
                        product.GetDataByName(Name);
                        if (product.Structure.Name == "")
                        {
                            product.Structure.Name = Name;
                            // New products get the line's price as their purchase price, a selling
                            // price and stock of 0, the row's unit, and pinyin initials taken from
                            // the name for searching.
                            product.Structure.Belong = 1; //没有分类就默认放到“其他”
                            product.Structure.BelongPath = "1";
                            product.Structure.PurchasePrice = r["Price"].ValueAsDouble;                           
                            product.Structure.Price = 0;//销售价格默认为0
                            product.Structure.Stock = 0;
                            product.Structure.Unit = r["Unit"].Value;
                            product.Structure.Initials = pinYin.GetPinYinFirstLetters(Name); //拼音首字母
                            product.Structure.SafeStock = 1; //安全库存默认为1
                            product.Add();                            
                        }
                        // Reads the product again whether it was just created or already existed,
                        // so the row always gets the stored ID.
                        product.GetDataByName(Name);
                        r["ProductID"].ValueAsLong = product.Structure.ID;
                    }
                }
            }
        }

        /// <summary>
        /// 保存清单
        /// </summary>
        protected override void OnBaseSaveSell()
        {
            // Rewrites this ticket's line items: it first deletes every Sell record with the same
            // code, so saving the same ticket again replaces its lines instead of duplicating
            // them.
            base.OnBaseSaveSell();
            string Code = txtTicketNumber.Text.Trim();
            using (Data.Tables.Sell.ExecutionExp sell = new Data.Tables.Sell.ExecutionExp(ConnStr))
            {
                sell.DeleteByCode(Code);
            }
            for (int i = 0; i < DataTable.Rows.Count; i++)
            {
                Row r = DataTable.Rows[i];
                double value = r["ProductID"].ValueAsDouble;

                // Rows whose ProductID reads as zero are not saved, which is why OnBaseSaveProduct
                // has to assign IDs before this step.
                if (value != 0)
                {
                    using (Data.Tables.Sell.ExecutionExp sell = new Data.Tables.Sell.ExecutionExp(ConnStr))
                    {
                        sell.Structure.Amount = r["Amount"].ValueAsDouble;
                        // Cess and Discount are stored as the fixed values 100 and 1; the prices
                        // and total come from the row as they are.
                        sell.Structure.Cess = 100D;
                        sell.Structure.Discount = 1;
                        sell.Structure.Price = r["Price"].ValueAsDouble;
                        sell.Structure.ProductID = value;
                        sell.Structure.ProductName = r["ProductName"].Value;
                        sell.Structure.ProductPrice = r["ProductPrice"].ValueAsDouble;
                        sell.Structure.Remarks = r["Remarks"].Value;
                        sell.Structure.Total = r["Total"].ValueAsDouble;
                        sell.Structure.SellCode = Code;
                        sell.Add();
                    }
                }
            }
        }

        /// <summary>
        /// 保存单据记录
        /// </summary>
        protected override void OnBaseSaveSellList(string Status)
        {
            // Upserts the ticket header: an existing record with this code is updated by ID,
            // otherwise a new one is added with the code.
            base.OnBaseSaveSellList(Status);
            string Code = txtTicketNumber.Text.Trim();
            using (Data.Tables.SellList.ExecutionExp sellList = new Data.Tables.SellList.ExecutionExp(ConnStr))
            {
                if (sellList.GetDataByCode(Code))
                {                    
                    sellList.Structure.ClientID = ClientID;                                       
                    sellList.Structure.Cash = Veltalix.String.Source(txtCash.Text.Trim()).toDouble;
                    // The date is stored as "yyyy-MM-dd" from the picker and the time as the
                    // current local time, with the user name fixed to "管理员".
                    sellList.Structure.Date = txtDateTimePicker.Value.ToString("yyyy-MM-dd");
                    sellList.Structure.Status = Status;
                    sellList.Structure.Time = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                    sellList.Structure.Total = ((Veltalix.String)txtTotal.Text.Trim()).toDouble;
                    sellList.Structure.TotalFinal = ((Veltalix.String)txtTotalFinal.Text.Trim()).toDouble;
                    sellList.Structure.UserName = "管理员";
                    sellList.Structure.AccountsBefore = ((Veltalix.String)txtAccountsBefore.Text.Trim()).toDouble;
                    sellList.UpdateByID();
                }
                else
                {
                    sellList.Structure.ClientID = ClientID;
                    sellList.Structure.Cash = Veltalix.String.Source(txtCash.Text.Trim()).toDouble;
                    sellList.Structure.Code = Code;
                    sellList.Structure.Date = txtDateTimePicker.Value.ToString("yyyy-MM-dd");
                    sellList.Structure.Status = Status;
                    sellList.Structure.Time = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                    sellList.Structure.Total = ((Veltalix.String)txtTotal.Text.Trim()).toDouble;
                    sellList.Structure.TotalFinal = ((Veltalix.String)txtTotalFinal.Text.Trim()).toDouble;
                    sellList.Structure.UserName = "管理员";
                    sellList.Structure.AccountsBefore = ((Veltalix.String)txtAccountsBefore.Text.Trim()).toDouble;
                    sellList.Add();
                }
            }
        }

        /// <summary>
        /// 保存库存变动
        /// </summary>
        protected override void OnBaseSaveStock()
        {
            // For each row with a ProductID, records the returned quantity as an outgoing stock
            // movement (In 0, Out = Amount), then recomputes that product's stock.
            base.OnBaseSaveStock();
            for (int i = 0; i < DataTable.Rows.Count; i++)
            {
                Row r = DataTable.Rows[i];
                long value = r["ProductID"].ValueAsLong;
                // The client name, code and summary are rebuilt on every iteration from the header
                // fields; unlike the ledger summaries, this one does not include a product name.
                string ClientName = txtClientName.Text.Trim();
                if (ClientName == "") ClientName = "散户";
                string Code = txtTicketNumber.Text.Trim();
                string Summary = "退货给[" + ClientName + "]";

                if (value != 0)
                {
                    //出库量
                    using (Data.Tables.ProductStock.Execution stock = new Data.Tables.ProductStock.Execution(ConnStr))
                    {
                        stock.Structure.Date = Veltalix.Time.Source(txtDateTimePicker.Value).toCommonFormatDateString;
                        stock.Structure.In = 0;
                        stock.Structure.Out = r["Amount"].ValueAsDouble;
                        stock.Structure.ProductID = value.ToString();
                        stock.Structure.Remarks = "";
                        stock.Structure.SellCode = Code;
                        stock.Structure.Summary = Summary;
                        stock.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                        stock.Structure.UserName = "管理员";
                        stock.Add();
                    }
                    //重新计算库存
                    using (Data.Tables.Product.ExecutionExp product = new Veltalix.Data.Tables.Product.ExecutionExp(ConnStr))
                    {
                        // Runs after each movement is added, so the product's stored stock
                        // includes the new Out quantity.
                        product.StockRecalculatedByID(value);
                    }
                }
            }
        }

        /// <summary>
        /// 打开一张单据
        /// </summary>
        /// <param name="code">单号</param>
        protected override void OnBaseSellLoad(string code)
        {
            // Rebuilds the grid from the stored Sell lines of the given ticket code, numbering the
            // rows from 1 in the order they are returned.
            base.OnBaseSellLoad(code);
            DataTable.ItemSelectClear();
            DataTable.Rows.Clear();
            //单据明细
            using (Veltalix.Data.Tables.Sell.ExecutionExp sell = new Data.Tables.Sell.ExecutionExp(ConnStr))
            {
                sell.GetDatasByCode(code);
                for (int i = 0; i < sell.StructureCollection.Count; i++)
                {
                    DataTable.Rows.Add();
                    Row r = DataTable.Rows[DataTable.Rows.Count - 1];
                    r["Number"].ValueAsLong = i + 1;
                    using (Data.Tables.Product.ExecutionExp product = new Data.Tables.Product.ExecutionExp(ConnStr))
                    {
                        // Name and unit come from the current product record looked up by the
                        // stored ID, not from the ProductName saved on the Sell line.
                        product.GetDataByID((long)sell.StructureCollection[i].ProductID);
                        r["ProductName"].Value = product.Structure.Name;
                        r["Unit"].Value = product.Structure.Unit;
                    }
                    r["Amount"].ValueAsDouble = sell.StructureCollection[i].Amount;
                    r["Price"].Value = Veltalix.Double.Source(sell.StructureCollection[i].Price).toMoney;
                    r["Total"].Value = Veltalix.Double.Source(sell.StructureCollection[i].Total).toMoney;
                    r["Remarks"].Value = sell.StructureCollection[i].Remarks;
                    // Restores the hidden ProductID and ProductPrice, so saving a loaded ticket
                    // again keeps each row's link to its product.
                    r["ProductID"].ValueAsDouble = sell.StructureCollection[i].ProductID;
                    r["ProductPrice"].Value = Veltalix.Double.Source(sell.StructureCollection[i].ProductPrice).toMoney;
                }
            }
            // Subtotals are recomputed from the loaded rows, which also overwrites txtTotal and
            // txtTotalFinal.
            OnBaseStatistics();
            DataTable.Refresh();
        }

        /// <summary>
        /// 系统设置
        /// </summary>
        protected override void OnBaseSetting()
        {
            // Adds nothing beyond the base behaviour; the settings button is hidden in
            // OnBaseDataTableColumnsInit.
            base.OnBaseSetting();
        }

        /// <summary>
        /// 进行小计处理
        /// </summary>
        protected override void OnBaseStatistics()
        {
            // Sums the Amount and Total columns into the statistics row, formats the total as
            // money and copies it into both txtTotal and txtTotalFinal; for example, rows of 7.00
            // and 10.00 give "17.00" in both fields.
            base.OnBaseStatistics();
            DataTable.Statistics["Amount"].ValueAsDouble = 0;
            DataTable.Statistics["Total"].ValueAsDouble = 0;
            for (int i = 0; i < DataTable.Rows.Count; i++)
            {
                DataTable.Statistics["Amount"].ValueAsDouble += DataTable.Rows[i]["Amount"].ValueAsDouble;
                DataTable.Statistics["Total"].ValueAsDouble += DataTable.Rows[i]["Total"].ValueAsDouble;
            }
            DataTable.Statistics["Total"].Value = Veltalix.Double.Source(DataTable.Statistics["Total"].ValueAsDouble).toMoney;
            txtTotal.Text = DataTable.Statistics["Total"].Value;
            // Any manual change to the final total is overwritten every time the subtotals are
            // recomputed.
            txtTotalFinal.Text = DataTable.Statistics["Total"].Value;
        }

        /// <summary>
        /// 启动这个视图
        /// </summary>
        protected override void OnBaseViewLoad()
        {
            // Renames the client list's Payables column header to "应付款".
            base.OnBaseViewLoad();
            ClientDataTableView.View.Columns["Payables"].Text = "应付款";
        }

        /// <summary>
        /// 检索客户信息
        /// </summary>
        protected override void OnBaseUpdateClient()
        {
            // Refills the client list with the dealers that GetDatasByKey matches for the current
            // client name text, with payables shown in money format.
            base.OnBaseUpdateClient();
            ClientDataTableView.View.ItemSelectClear();
            ClientDataTableView.View.Rows.Clear();
            //客户信息
            string ClientName = txtClientName.Text.Trim();//客户
            using (Data.Tables.Dealer.ExecutionExp dealer = new Data.Tables.Dealer.ExecutionExp(ConnStr))
            {
                dealer.GetDatasByKey(ClientName);
                for (int i = 0; i < dealer.StructureCollection.Count; i++)
                {
                    ClientDataTableView.View.Rows.Add();
                    Row r = ClientDataTableView.View.Rows[ClientDataTableView.View.Rows.Count - 1];
                    r["Name"].Value = dealer.StructureCollection[i].Name;
                    r["Tel"].Value = dealer.StructureCollection[i].Tel;
                    r["Address"].Value = dealer.StructureCollection[i].Address;
                    r["Payables"].Value = Veltalix.Double.Source(dealer.StructureCollection[i].Payables).toMoney;
                }
            }
            ClientDataTableView.View.Refresh();
        }

        /// <summary>
        /// 进行交易小计统计
        /// </summary>
        protected override void OnBaseStatisticsMoney()
        {
            double Total = Veltalix.String.Source(txtTotalFinal.Text.Trim()).toDouble;
            double Cash = Veltalix.String.Source(txtCash.Text.Trim()).toDouble;
            double Accounts = Veltalix.String.Source(txtAccountsBefore.Text.Trim()).toDouble;
            txtAccountsAfter.Text = Veltalix.Double.Source(Accounts - Total + Cash).toMoney;
        }

        /// <summary>
        /// 显示客户的资料
        /// </summary>
        protected override void BaseShowClient(string ClientName)
        {
            // Fills the client fields, the previous balance (the dealer's payables) and ClientID
            // from an exact name match; when no dealer is found, the fields and ClientID keep
            // their current values.
            using (Data.Tables.Dealer.ExecutionExp dealer = new Data.Tables.Dealer.ExecutionExp(ConnStr))
            {
                dealer.GetDataByName(ClientName);
                if (dealer.Structure.Name != "")
                {
                    txtClientName.Text = dealer.Structure.Name;
                    txtClientTel.Text = dealer.Structure.Tel;
                    txtClientAddress.Text = dealer.Structure.Address;
                    txtAccountsBefore.Text = Veltalix.Double.Source(dealer.Structure.Payables).toMoney;
                    ClientID = dealer.Structure.ID;
                }
            }
        }
    }
}
