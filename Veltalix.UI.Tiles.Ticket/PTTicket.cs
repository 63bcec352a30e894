/*
 * A sales ticket of type "PT" built on TicketBase: it defines the line-item grid, fills rows from
 * product lookups and keeps line and ticket totals in step, then writes the finished ticket to
 * several data tables. Edits flow through the base-class hooks: a change to ProductName, Amount or
 * Price recomputes that row's Total and calls OnBaseStatistics, which sums every row into txtTotal
 * and txtTotalFinal. The save hooks share state: OnBaseSaveClient sets base.ClientID, which the
 * sell list and client account records use. OnBaseSaveProduct fills empty ProductID cells, and
 * OnBaseSaveSell and OnBaseSaveStock write a row only when that cell is non-zero. Printing runs
 * through a PrintViewDialog whose init handler sets the page count and whose page handler draws
 * the header, one slice of rows and a footer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using Veltalix.UI;
using Veltalix.UI.Table;
using Veltalix.UI.Ticket;
using Veltalix.Data;
using Veltalix.Data.Tables;

namespace Veltalix.UI.Tiles.Ticket
{
    //单据的一种：PT
    public class PTTicket : TicketBase
    {
        /// <summary>
        /// Assigned only through the write-only MainTiles setter; OnBasePrint calls GetDir on it
        /// without a null check, so it must be set before printing.
        /// </summary>
        private Main _MainTiles=null;
        public Main MainTiles
        {
            set 
            {
                _MainTiles = value;
            }
        }

        //单据加载
        override protected void OnBaseLoad()
        {
            // The same TicketType string is passed to LoadData for history and to
            // PrintViewDialog.Init when printing.
            this.TicketType = "PT";
        }

        //添加空白行
        override protected void OnBaseAddLine()
        {
            base.OnBaseAddLine();

            // The new row must be the last row, because OnBaseFillNewRow numbers the row at
            // Rows.Count - 1.
            this.DataTable.Rows.Add();
            this.OnBaseFillNewRow();
            this.OnBaseStatistics();

            // Selects the Number cell of the row just added; with 3 existing rows the new row has
            // index 3 and shows Number 4.
            this.DataTable.ItemSelect("Number", this.DataTable.Rows.Count - 1);
        }

        //开始一张全新的单据
        override protected void OnBaseAddNewReceipt()
        {
            base.OnBaseAddNewReceipt();

            // Clears the selection before clearing the rows so that no selection points at a
            // removed row.
            this.DataTable.ItemSelectClear();
            this.DataTable.Rows.Clear();

            // Gives the ticket a fresh code; the price-history query in UpdatePrice only matches
            // sell codes that begin with 'PT-' or 'TH-'.
            this.txtTicketNumber.Text = GetNewCode("PT");
            this.txtClientName.Text = "";
            this.txtClientTel.Text = "";
            this.txtClientAddress.Text = "";
            this.txtAccountsBefore.Text = "0.00";
            this.txtTotal.Text = "0.00";
            this.txtTotalFinal.Text = "0.00";
            this.txtCash.Text = "";
            this.txtAccountsAfter.Text = "0.00";
            this.txtDateTimePicker.Value = DateTime.Now;

            // Edit mode is entered before the blank line is added, so the new ticket opens with
            // one empty editable row.
            this.EditMode();

            //添加空白行
            this.OnBaseAddLine();
        }

        //各列初始化
        override protected void OnBaseDataTableColumnsInit()
        {
            base.OnBaseDataTableColumnsInit();

            // Cells are addressed by these first names (Number, ProductName, and so on) everywhere
            // else in this class, so renaming a column means changing every Row["..."] lookup.
            this.DataTable.Columns.Add("Number", "序号", 60);
            this.DataTable.Columns.Add("ProductName", "名称", 280);
            this.DataTable.Columns.Add("Amount", "数量", 80);
            this.DataTable.Columns.Add("Unit", "单位", 80);
            this.DataTable.Columns.Add("Price", "售价", 80);
            this.DataTable.Columns.Add("Total", "金额", 100);
            this.DataTable.Columns.Add("Remarks", "备注", 150);
            // ProductPrice keeps the catalog price and ProductID keeps the product key; an empty
            // ProductID marks a name that is not yet in the product table.
            this.DataTable.Columns.Add("ProductPrice", "隐藏的原价", 80);
            this.DataTable.Columns.Add("ProductID", "隐藏的索引", 100);

            this.DataTable.Columns["Amount"].Align = HorizontalAlignment.Right;
            this.DataTable.Columns["Price"].Align = HorizontalAlignment.Right;
            this.DataTable.Columns["Total"].Align = HorizontalAlignment.Right;

            this.DataTable.Columns["ProductID"].Visible = false;
            this.DataTable.Columns["ProductPrice"].Visible = false;

            // Sets the editing order: after Amount the cursor moves to Price, and after Price or
            // Remarks it goes back to ProductName.
            this.DataTable.Columns["Amount"].NextEditColumn="Price";
            this.DataTable.Columns["Price"].NextEditColumn="ProductName";
            this.DataTable.Columns["Remarks"].NextEditColumn="ProductName";

            // Number and Total are computed by code, so users cannot type in them.
            this.DataTable.Columns["Number"].ReadOnly = true;
            this.DataTable.Columns["Total"].ReadOnly = true;

            this.toolSetting.Visible = false;
            this.toolSettingSeparator.Visible = false;
        }

        //新行数据自动填充
        override protected void OnBaseFillNewRow()
        {
            base.OnBaseFillNewRow();

            // Relies on the row having just been appended; the number is 1-based, so index i gets
            // i + 1.
            Int32 i = this.DataTable.Rows.Count - 1;

            this.DataTable.Rows[i]["Number"].ValueAsLong = i + 1;
        }

        //历史记录
        override protected void OnBaseHistory()
        {
            base.OnBaseHistory();

            this.LoadData(TicketType);
        }

        //标题行开始编辑后相应的事件
        override protected void OnBaseItemEditBeginning(TableEventArgs e)
        {
            base.OnBaseItemEditBeginning(e);

            // Skips every lookup popup setup when the whole grid is read-only, for example when
            // viewing a saved ticket.
            if (this.DataTable.ReadOnly) return;
            // For ProductName, only the popup's columns are rebuilt here; its rows are filled
            // later by UpdateProductName as the user types.
            if (this.DataTable.ColumnSubs[e.ColumnIndex].Name == "ProductName")
            {
                if (!this.DataTable.Rows[e.RowIndex].ReadOnly)
                {
                    string Name = this.DataTable.Rows[e.RowIndex][this.DataTable.ColumnSubs[e.ColumnIndex].Name].Value;

                    this.DataTable.ViewTable.ItemSelectClear();
                    this.DataTable.ViewTable.Rows.Clear();

                    this.DataTable.ViewTable.Columns.clear();
                    this.DataTable.ViewTable.Columns.Add("Name", "名称", 150);
                    this.DataTable.ViewTable.Columns.Add("Belong", "类别", 100);
                    this.DataTable.ViewTable.Columns.Add("Unit", "单位", 60);
                    this.DataTable.ViewTable.Columns.Add("Price", "价格", 60, HorizontalAlignment.Right);
                    this.DataTable.ViewTable.Columns.Add("Stock", "库存", 60, HorizontalAlignment.Right);

                    // The new column set must be applied before any rows are added, because popup
                    // cells are looked up by these column names.
                    this.DataTable.ViewTable.UpdateColumns();
                }
            }
            else if (this.DataTable.ColumnSubs[e.ColumnIndex].Name == "Price")
            {
                // For Price, the popup lists recent prices of this product for the current client
                // and is shown at once, without waiting for typing.
                if (!this.DataTable.Rows[e.RowIndex].ReadOnly)
                {
                    // Reads the product name already committed in this row, not the edit box text.
                    string ProductName = this.DataTable.Rows[e.RowIndex]["ProductName"].Value;

                    this.DataTable.ViewTable.ItemSelectClear();
                    this.DataTable.ViewTable.Rows.Clear();

                    this.DataTable.ViewTable.Columns.clear();
                    this.DataTable.ViewTable.Columns.Add("Price", "价格", 60, HorizontalAlignment.Right);
                    this.DataTable.ViewTable.Columns.Add("Code", "单号", 150,HorizontalAlignment.Center);
                    this.DataTable.ViewTable.Columns.Add("Date", "日期", 100, HorizontalAlignment.Center);
                    this.DataTable.ViewTable.Columns.Add("Amount", "数量", 60, HorizontalAlignment.Right);

                    this.DataTable.ViewTable.UpdateColumns();
                    this.DataTable.ViewTable.Refresh();
                    // Sizes the popup to the sum of its column widths plus 17.
                    this.DataTable.ViewTable.Width = this.DataTable.ViewTable.ColumnsWidth + 17;
                    // Rows are loaded after the columns are set up, because UpdatePrice writes
                    // cells named Price, Code, Amount and Date.
                    this.UpdatePrice(ProductName);
                    this.DataTable.SelectViewShow();
                }
            }
        }

        //更新货物名称
        private void UpdateProductName(string ProductName)
        {
            // Appends one popup row for each product that GetDatasByKey returns for the typed key;
            // the caller clears the popup rows first, so results do not pile up.
            using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(base.ConnStr))
            {
                P.GetDatasByKey(ProductName);
                Veltalix.UI.Table.Row Row;

                for (int i = 0; i < P.StructureCollection.Count; i++)
                {
                    this.DataTable.ViewTable.Rows.Add();

                    Row = this.DataTable.ViewTable.Rows[this.DataTable.ViewTable.Rows.Count - 1];

                    Row["Name"].Value = P.StructureCollection[i].Name;
                    Row["Belong"].Value = P.StructureCollection[i]["BelongName"];
                    Row["Unit"].Value = P.StructureCollection[i].Unit;
                    // The price is shown as money text, while stock is stored as a number.
                    Row["Price"].Value = ((Veltalix.Double)P.StructureCollection[i].Price).toMoney;
                    Row["Stock"].ValueAsDouble = P.StructureCollection[i].Stock;
                }
            }
        }

        //更新货物价格
        private void UpdatePrice(string ProductName)
        {
            // Clears old rows so that only the latest query results remain in the popup.
            this.DataTable.ViewTable.Rows.Clear();

            using (Data.OleDB DB = new Data.OleDB())
            {
                DB.setConn(base.ConnStr);

                // The query filters on the client ID currently held by the base class, which
                // OnBaseSaveClient sets when a ticket is saved.
                Int64 CID = base.ClientID;
                // PN is placed straight into the SQL text after ProductName=, so it must already
                // be in literal form.
                string PN = new Veltalix.Data.Tables.ClassAccessValue(ProductName).Value;

                // Joins each sell line to its list header to get the date, then keeps the 5 newest
                // lines by Sell.ID for this client and product, taking only PT and TH codes.
                DB.NewCmd("select Top 5 [Sell].*,[SellList].[Date] from [Sell],[SellList] where [Sell].[SellCode]=[SellList].[Code] and ClientID=" + CID + " and ProductName=" + PN + " and ([Sell].[SellCode] like 'PT-%' or [Sell].[SellCode] like 'TH-%') order by [Sell].[ID] desc");
                DB.ExecuteReader();

                while (DB.DataReader.Read())
                {
                    this.DataTable.ViewTable.Rows.Add();

                    Row Row = this.DataTable.ViewTable.Rows[this.DataTable.ViewTable.Rows.Count - 1];

                    Row["Price"].Value = DB.DataReader["Price"].ToString();
                    Row["Code"].Value = DB.DataReader["SellCode"].ToString();
                    Row["Amount"].ValueAsDouble = Veltalix.String.Source(DB.DataReader["Amount"].ToString()).toDouble;
                    Row["Date"].Value = DB.DataReader["Date"].ToString();
                }
            }
        }

        //单元编辑改变时发生；货品名称变更时将自动填充价格，包括售价、进价
        override protected void OnBaseItemEditTextChanged()
        {
            base.OnBaseItemEditTextChanged();

            // The hook can fire when no cell is selected; both indexes must be 0 or more before
            // they are used.
            if ((this.DataTable.SelectedColumnIndex < 0) || (this.DataTable.SelectedRowIndex < 0)) return;

            string ColumnName = this.DataTable.ColumnSubs[this.DataTable.SelectedColumnIndex].Name;

            switch (ColumnName)
            {
                case "ProductName":
                    if (!this.DataTable.Rows[this.DataTable.SelectedRowIndex].ReadOnly)
                    {
                        this.DataTable.ViewTable.ItemSelectClear();
                        this.DataTable.ViewTable.Rows.Clear();

                        // Uses the text being typed in the edit box, so the suggestions follow
                        // each keystroke.
                        string ProductName = this.DataTable.EditBox.Text;

                        this.UpdateProductName(ProductName);

                        if (this.DataTable.ViewTable.Rows.Count > 0)
                        {
                            // Pre-selects the first suggestion only when there is at least one
                            // match.
                            this.DataTable.ViewTable.ItemSelect(0, 0);
                        }
                        this.DataTable.ViewTable.Refresh();
                        this.DataTable.ViewTable.Width = this.DataTable.ViewTable.ColumnsWidth + 17;
                        this.DataTable.SelectViewShow();
                    }

                    break;
            }
        }

        //单元值改变后的事件
        override protected void OnBaseItemValueChanged(TableEventArgs e)
        {
            base.OnBaseItemValueChanged(e);

            // Guards against events raised for header or empty positions.
            if ((e.ColumnIndex < 0) || (e.RowIndex < 0)) return;

            Row Row;
            string PN,ColumnName = this.DataTable.ColumnSubs[e.ColumnIndex].Name;

            switch (ColumnName)
            {
                case "ProductName":
                    if (!this.DataTable.Rows[e.RowIndex].ReadOnly)
                    {
                        Row = this.DataTable.Rows[e.RowIndex];

                        // The ID is cleared first, so a name with no matching product leaves the
                        // row without an ID; OnBaseSaveProduct later creates that product on save.
                        Row["ProductID"].Value = "";

                        using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(base.ConnStr))
                        {
                            PN = Row[this.DataTable.ColumnSubs[e.ColumnIndex].Name].Value;
                            P.GetDataByName(PN);

                            // An empty Structure.Name means GetDataByName found nothing; in that
                            // case Unit and Price keep their previous values.
                            if (P.Structure.Name != "")
                            {
                                Row["ProductID"].ValueAsLong = P.Structure.ID;

                                Row["Unit"].Value = P.Structure.Unit;
                                Row["ProductPrice"].ValueAsDouble = P.Structure.Price;
                                // Price starts from the catalog price, and Total is Amount times
                                // Price; for Amount 3 and price 12.5, Total gets the toMoney text
                                // of 37.5.
                                Row["Price"].Value = Veltalix.Double.Source(Row["ProductPrice"].ValueAsDouble).toMoney;
                                Row["Total"].Value = Veltalix.Double.Source(Row["Amount"].ValueAsDouble * Row["Price"].ValueAsDouble).toMoney;

                                this.OnBaseStatistics();
                            }
                        }
                    }

                    break;

                case "Price":
                    if (!this.DataTable.Rows[e.RowIndex].ReadOnly)
                    {
                        Row = this.DataTable.Rows[e.RowIndex];

                        // Changing the price recomputes only this row's Total, then
                        // OnBaseStatistics refreshes the ticket totals.
                        Row["Total"].Value = Veltalix.Double.Source(Row["Amount"].ValueAsDouble * Row["Price"].ValueAsDouble).toMoney;

                        this.OnBaseStatistics();
                    }

                    break;

                case "Amount":
                    if (!this.DataTable.Rows[e.RowIndex].ReadOnly)
                    {
                        Row = this.DataTable.Rows[e.RowIndex];

                        // Same rule as for Price: Total = Amount × Price, followed by new totals.
                        Row["Total"].Value = Veltalix.Double.Source(Row["Amount"].ValueAsDouble * Row["Price"].ValueAsDouble).toMoney;

                        this.OnBaseStatistics();
                    }

                    break;
            }
        }

        //打印
        override protected void OnBasePrint()
        {
            base.OnBasePrint();

            // Reads the "Local" directory from the main tiles and passes it with TicketType to the
            // dialog's Init.
            string LocalPath = this._MainTiles.GetDir("Local");

            PrintViewDialog PVD = new PrintViewDialog();

            // Handlers are attached before Init and ShowDialog so they are in place when the
            // dialog raises them.
            PVD.PagePrintInit += new PrintViewDialog.PagePrintInitHandler(f_PagePrintInit);
            PVD.PagePrint += new PrintViewDialog.PagePrintHandler(f_PagePrint);

            PVD.Init(LocalPath, this.TicketType);

            PVD.ShowDialog();
        }

        //打印页面
        void f_PagePrint(object sender, PaintViewEventArgs e)
        {
            // Draws one page from top to bottom, moving e.VerticalPosition down after each band:
            // date and code line, client line, a slice of grid rows, then the footer.
            PrintViewDialog PVD = (PrintViewDialog)sender;

            Font F = new Font("宋体", 9);
            Font F1 = new Font("宋体", 10.5f, FontStyle.Bold);

            int HeightCurrent = e.VerticalPosition;
            int PageLeft = PVD.PageLeft;

            Graphics g = e.Graphics;

            g.DrawString("日期：" + Veltalix.Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString, F, Brushes.Black, PageLeft, e.VerticalPosition);

            string CodeTemp = "单号：" + this.txtTicketNumber.Text.Trim();
            // Right-aligns the ticket code: x = PageWidth - PageLeft - measured text width.
            g.DrawString(CodeTemp, F, Brushes.Black, PVD.PageWidth - PageLeft - g.MeasureString(CodeTemp, F).Width, e.VerticalPosition);

            e.VerticalPosition += 20;

            string W = "客户：" + this.txtClientName.Text.Trim();
            // Phone and address are added only when not blank, so a walk-in ticket prints just the
            // client name.
            if (this.txtClientTel.Text.Trim() != "") W += "  联系方式：" + this.txtClientTel.Text.Trim();
            if (this.txtClientAddress.Text.Trim() != "") W += " 地址：" + this.txtClientAddress.Text.Trim();
            g.DrawString(W, F, Brushes.Black, PageLeft, e.VerticalPosition);

            e.VerticalPosition += 20;

            // Page p prints rows starting at (p - 1) × RowCount; with RowCount 20, page 2 prints
            // rows 20 to 39, and the height PrintOutput returns moves the cursor down.
            e.VerticalPosition += this.DataTable.PrintOutput(e.Graphics, new Point(PageLeft, e.VerticalPosition), (e.Page - 1) * e.RowCount, e.RowCount, PVD.PageWidth - PVD.PageLeft * 2, false);

            if (e.Page == PVD.PageCount)
            {
                #region 最后一页

                // Spaces the four footer labels evenly; with PageWidth 800, i is 200, so they sit
                // at PageLeft + 5, +200, +400 and +600.
                Int32 i = (PVD.PageWidth - 200) / 3;
                g.DrawString("合计信息", F1, Brushes.Black, PageLeft + 5, e.VerticalPosition + 7);
                // The quantity comes from the grid's statistics row, the amount due from
                // txtTotalFinal and the amount received from txtCash.
                g.DrawString("数量：" + this.DataTable.Statistics["Amount"].ValueAsDouble, F1, Brushes.Black, PageLeft + i, e.VerticalPosition + 7);
                g.DrawString("应收金额：" + Veltalix.Double.Source(this.txtTotalFinal.Text.Trim()).toMoney, F1, Brushes.Black, PageLeft + i * 2, e.VerticalPosition + 7);
                g.DrawString("实收金额：" + Veltalix.Double.Source(this.txtCash.Text.Trim()).toMoney, F1, Brushes.Black, PageLeft + i * 3, e.VerticalPosition + 7);

                #endregion
            }
            else
            {
                // Pages before the last show "page x/y, continued" at the right instead of the
                // totals.
                string P = "当前第" + e.Page + "/" + PVD.PageCount + "页，后接下一页>>";
                g.DrawString(P, F1, Brushes.Black, PVD.PageWidth - PageLeft - g.MeasureString(P, F1).Width, e.VerticalPosition + 7);
            }

            // Leaves 28 units for the footer text, then draws a rule across the printable width.
            e.VerticalPosition += 28;
            g.DrawLine(Pens.Black, PageLeft, e.VerticalPosition, PVD.PageWidth - PageLeft, e.VerticalPosition);
        }

        //打印页面初始化
        void f_PagePrintInit(object sender, PaintViewEventArgs e)
        {
            PrintViewDialog PVD = (PrintViewDialog)sender;

            // Rounds up: 45 rows with RowCount 20 give 2, and the remainder of 5 adds a third
            // page; an empty grid gives 0 pages.
            PVD.PageCount = this.DataTable.Rows.Count / e.RowCount;
            if (this.DataTable.Rows.Count % e.RowCount != 0) PVD.PageCount++;

            // The table height is the header height plus RowCount row heights plus 68 more for the
            // lines drawn around the grid.
            e.TableHeight = this.DataTable.HeadsHeight + DataTable.UnitHeight * e.RowCount + 68;
        }

        //保存账目
        override protected void OnBaseSaveAccounts()
        {
            base.OnBaseSaveAccounts();

            // A blank client name is recorded as "散户".
            string CN = this.txtClientName.Text.Trim();
            if (CN == "") CN = "散户";

            string R = this.txtTicketNumber.Text.Trim();
            // Builds the summary from the client and the first product, adding "等" when there is
            // more than one row; for a blank client with rows A and B it gives 销售给[散户],A等.
            string S = "销售给[" + CN + "]";
            if (this.DataTable.Rows.Count > 0) S += ("," + this.DataTable.Rows[0]["ProductName"].Value);
            if (this.DataTable.Rows.Count > 1) S += "等";
            double M = Veltalix.String.Source(this.txtCash.Text.Trim()).toDouble;

            // Writes an income entry only when some cash was received; the income is the cash,
            // outlay is 0, and the receipt is the ticket code.
            if (M != 0)
            {
                using (Veltalix.Data.Tables.Accounts.ExecutionExp A = new Veltalix.Data.Tables.Accounts.ExecutionExp(ConnStr))
                {
                    A.Structure.Category = "主营业务收入";
                    A.Structure.Date = Veltalix.Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
                    A.Structure.Income = M;
                    A.Structure.Outlay = 0;
                    A.Structure.Receipt = R;
                    A.Structure.Remarks = "";
                    A.Structure.Summary = S;
                    A.Structure.Time = Veltalix.Time.Now.toCommonFormatString;

                    A.Add();
                }
            }
        }

        //保存客户
        override protected void OnBaseSaveClient(string ClientName,string ClientTel,string ClientAddress)
        {
            base.OnBaseSaveClient(ClientName, ClientTel, ClientAddress);

            using (Veltalix.Data.Tables.Client.ExecutionExp C = new Veltalix.Data.Tables.Client.ExecutionExp(this.ConnStr))
            {
                // GetDataByName returns false when no client has this name; a new client is added
                // with zero payables and read back by name to get its generated ID.
                if (!C.GetDataByName(ClientName))
                {
                    C.Structure.Name = ClientName;
                    C.Structure.Tel = ClientTel;
                    C.Structure.Address = ClientAddress;
                    C.Structure.Payables = 0;
                    C.Add();

                    C.GetDataByName(ClientName);
                    base.ClientID = C.Structure.ID;
                }
                else
                {
                    // For an existing client the ID is taken first; tel and address are written
                    // back only when one of them changed.
                    base.ClientID = C.Structure.ID;

                    if ((C.Structure.Tel != ClientTel) || (C.Structure.Address != ClientAddress))
                    {
                        C.Structure.Tel = ClientTel;
                        C.Structure.Address = ClientAddress;

                        C.UpdateByID();
                    }
                }
            }
        }

        //保存客户账目
        override protected void OnBaseSaveClientAccounts()
        {
            base.OnBaseSaveClientAccounts();

            string CN = this.txtClientName.Text.Trim();
            if (CN == "") CN = "散户";

            string R = this.txtTicketNumber.Text.Trim();
            string S = "销售给[" + CN + "]";
            if (this.DataTable.Rows.Count > 0) S += ("," + this.DataTable.Rows[0]["ProductName"].Value);
            if (this.DataTable.Rows.Count > 1) S += "等";
            // X is the amount due for the ticket and Y is the cash received; both are parsed from
            // the text boxes.
            double X = Veltalix.String.Source(this.txtTotalFinal.Text.Trim()).toDouble;
            double Y = Veltalix.String.Source(this.txtCash.Text.Trim()).toDouble;

            // No client account entry is written when the ticket is paid exactly.
            if (X != Y)
            {
                using (Veltalix.Data.Tables.ClientAccounts.Execution A = new Veltalix.Data.Tables.ClientAccounts.Execution(ConnStr))
                {
                    A.Structure.ClientID = this.ClientID;
                    A.Structure.Date = Veltalix.Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
                    // Only the difference is recorded: total 100 with cash 60 gives Payables 40,
                    // and cash 120 gives Paid 20.
                    if (X > Y)
                    {
                        A.Structure.Paid = 0;
                        A.Structure.Payables = X - Y;
                    }
                    else
                    {
                        A.Structure.Paid = Y - X;
                        A.Structure.Payables = 0;
                    }
                    
                    A.Structure.Receipt = R;
                    A.Structure.Remarks = "";
                    A.Structure.Summary = S;
                    A.Structure.Time = Veltalix.Time.Now.toCommonFormatString;

                    A.Add();
                }

                using (Veltalix.Data.Tables.Client.ExecutionExp C = new Veltalix.Data.Tables.Client.ExecutionExp(this.ConnStr))
                {
                    // After the entry is added, the client's payables are recalculated from its
                    // account records.
                    C.PayablesRecalculatedByID(this.ClientID);
                }
            }
        }

        //保存货品
        override protected void OnBaseSaveProduct()
        {
            base.OnBaseSaveProduct();

            for(int i=0;i<this.DataTable.Rows.Count;i++)
            {
                Veltalix.UI.Table.Row DataRow = this.DataTable.Rows[i];

                string PID = DataRow["ProductID"].Value;
                string PN = DataRow["ProductName"].Value;

                WELVIREL.Word.SimpTradPinYin CTP = new WELVIREL.Word.SimpTradPinYin();

                // Rows with a name but no ID are matched by name; if no product exists, one is
                // created from the row's price and unit, with fixed defaults and initials from the
                // pinyin first letters.
                if ((PID == "") && (PN != ""))
                {
                    using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(this.ConnStr))
                    {
                        if (!P.GetDataByName(PN))
                        {
                            P.Structure.Name = PN;
                            P.Structure.Belong = 1;
                            P.Structure.BelongPath = "1";
                            P.Structure.PurchasePrice = 0;
                            P.Structure.Price = DataRow["Price"].ValueAsDouble;
                            P.Structure.Stock = 0;
                            P.Structure.Unit = DataRow["Unit"].Value;
                            P.Structure.Initials = CTP.GetPinYinFirstLetters(PN);
                            P.Structure.SafeStock = 1;
                            
                            P.Add();

                            // Reads the product back after Add so that Structure.ID holds the
                            // stored key.
                            P.GetDataByName(PN);
                        }

                        // Writing the ID into the hidden cell lets OnBaseSaveSell and
                        // OnBaseSaveStock include this row.
                        DataRow["ProductID"].ValueAsLong = P.Structure.ID;
                    }
                }
                else
                {
                    // Also reached by rows whose name is empty; an existing product gets the row's
                    // price only when its stored price is zero or less.
                    using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(this.ConnStr))
                    {
                        P.GetDataByName(PN);
                        if (P.Structure.Price <= 0)
                        {
                            P.Structure.Price = DataRow["Price"].ValueAsDouble;
                            P.UpdateByID();
                        }
                    }
                }
            }
        }

        //保存销售记录
        override protected void OnBaseSaveSell()
        {
            base.OnBaseSaveSell();

            string sellCode = this.txtTicketNumber.Text.Trim();

            using (Veltalix.Data.Tables.Sell.ExecutionExp S = new Veltalix.Data.Tables.Sell.ExecutionExp(this.ConnStr))
            {
                // Deletes all sell lines already stored under this code, so saving the same ticket
                // again replaces its lines.
                S.DeleteByCode(sellCode);
            }

            for(int i=0;i<this.DataTable.Rows.Count;i++)
            {
                Veltalix.UI.Table.Row DataRow = this.DataTable.Rows[i];

                double PID = DataRow["ProductID"].ValueAsDouble;

                // Rows without a product ID, such as the blank trailing row, are not saved.
                if(PID!=0)
                {
                    using (Veltalix.Data.Tables.Sell.ExecutionExp S = new Veltalix.Data.Tables.Sell.ExecutionExp(this.ConnStr))
                    {
                        S.Structure.Amount = DataRow["Amount"].ValueAsDouble;
                        // Cess and Discount are stored as fixed values for every PT line.
                        S.Structure.Cess = 100;
                        S.Structure.Discount = 1;
                        S.Structure.Price = DataRow["Price"].ValueAsDouble;
                        S.Structure.ProductID = PID;
                        S.Structure.ProductName = DataRow["ProductName"].Value;
                        S.Structure.ProductPrice = DataRow["ProductPrice"].ValueAsDouble;
                        S.Structure.Remarks = DataRow["Remarks"].Value;
                        S.Structure.Total = DataRow["Total"].ValueAsDouble;
                        S.Structure.SellCode = sellCode;
                        
                        S.Add();
                    }
                }
            }
        }

        //保存销售记录 Sell List
        override protected void OnBaseSaveSellList(string Status)
        {
            base.OnBaseSaveSellList(Status);

            string code=this.txtTicketNumber.Text.Trim();

            using (Veltalix.Data.Tables.SellList.ExecutionExp S = new Veltalix.Data.Tables.SellList.ExecutionExp(this.ConnStr))
            {
                // The header is updated when a record with this code exists and inserted
                // otherwise; Code is set only on insert, and the other fields match in both
                // branches.
                if (S.GetDataByCode(code))
                {
                    S.Structure.ClientID = base.ClientID;
                    S.Structure.Cash = Veltalix.String.Source(this.txtCash.Text.Trim()).toDouble;
                    // Date and time here use explicit yyyy-MM-dd formats instead of the
                    // Veltalix.Time helpers used elsewhere.
                    S.Structure.Date = this.txtDateTimePicker.Value.ToString("yyyy-MM-dd");
                    S.Structure.Status = Status;
                    S.Structure.Time = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                    S.Structure.Total = Veltalix.String.Source(this.txtTotal.Text.Trim()).toDouble;
                    S.Structure.TotalFinal = Veltalix.String.Source(this.txtTotalFinal.Text.Trim()).toDouble;
                    S.Structure.UserName = "管理员";
                    S.Structure.AccountsBefore = Veltalix.String.Source(this.txtAccountsBefore.Text.Trim()).toDouble;

                    S.UpdateByID();
                }
                else
                {
                    S.Structure.ClientID = base.ClientID;
                    S.Structure.Cash = Veltalix.String.Source(this.txtCash.Text.Trim()).toDouble;
                    S.Structure.Code = code;
                    S.Structure.Date = this.txtDateTimePicker.Value.ToString("yyyy-MM-dd");
                    S.Structure.Status = Status;
                    S.Structure.Time = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                    S.Structure.Total = Veltalix.String.Source(this.txtTotal.Text.Trim()).toDouble;
                    S.Structure.TotalFinal = Veltalix.String.Source(this.txtTotalFinal.Text.Trim()).toDouble;
                    S.Structure.UserName = "管理员";
                    S.Structure.AccountsBefore = Veltalix.String.Source(this.txtAccountsBefore.Text.Trim()).toDouble;

                    S.Add();
                }
            }
        }

        //保存库存
        override protected void OnBaseSaveStock()
        {
            base.OnBaseSaveStock();

            for (int i = 0; i < this.DataTable.Rows.Count; i++)
            {
                Veltalix.UI.Table.Row DataRow = this.DataTable.Rows[i];

                // Only rows with a non-zero ProductID get a stock movement.
                Int64 PID = DataRow["ProductID"].ValueAsLong;

                string CN = this.txtClientName.Text.Trim();
                if (CN == "") CN = "散户";

                string ST = this.txtTicketNumber.Text.Trim();
                string S = "销售给[" + CN + "]";

                if (PID != 0)
                {
                    using (Veltalix.Data.Tables.ProductStock.Execution S1 = new Veltalix.Data.Tables.ProductStock.Execution(this.ConnStr))
                    {
                        S1.Structure.Date = Veltalix.Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
                        S1.Structure.In = 0;
                        // A sale moves stock out only: Out is the row amount and In is 0.
                        S1.Structure.Out = DataRow["Amount"].ValueAsDouble;
                        S1.Structure.ProductID = PID.ToString();
                        S1.Structure.Remarks = "";
                        S1.Structure.SellCode = ST;
                        S1.Structure.Summary = S;
                        S1.Structure.Time = Veltalix.Time.Now.toCommonFormatString;
                        S1.Structure.UserName = "管理员";

                        S1.Add();
                    }

                    using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(this.ConnStr))
                    {
                        // After each movement the product's stock is recalculated from its
                        // movements.
                        P.StockRecalculatedByID(PID);
                    }
                }
            }
        }

        //读取特定单据
        override protected void OnBaseSellLoad(string code)
        {
            base.OnBaseSellLoad(code);

            // Clears the grid before loading, so the rows shown match exactly the stored lines for
            // this code.
            this.DataTable.ItemSelectClear();
            this.DataTable.Rows.Clear();

            using (Veltalix.Data.Tables.Sell.ExecutionExp S = new Veltalix.Data.Tables.Sell.ExecutionExp(this.ConnStr))
            {
                S.GetDatasByCode(code);

                for (int i = 0; i < S.StructureCollection.Count; i++)
                {
                    this.DataTable.Rows.Add();

                    Veltalix.UI.Table.Row Row = this.DataTable.Rows[this.DataTable.Rows.Count - 1];

                    // Numbers rows from 1 in the order GetDatasByCode returns them.
                    Row["Number"].ValueAsLong = i + 1;

                    using (Veltalix.Data.Tables.Product.ExecutionExp P = new Veltalix.Data.Tables.Product.ExecutionExp(this.ConnStr))
                    {
                        // Name and unit come from the current product record found by the stored
                        // ProductID, not from the ProductName saved on the line.
                        P.GetDataByID((Int64)S.StructureCollection[i].ProductID);

                        Row["ProductName"].Value = P.Structure.Name;
                        Row["Unit"].Value = P.Structure.Unit;
                    }

                    Row["Amount"].ValueAsDouble = S.StructureCollection[i].Amount;
                    Row["Price"].Value = Veltalix.Double.Source(S.StructureCollection[i].Price).toMoney;
                    Row["Total"].Value = Veltalix.Double.Source(S.StructureCollection[i].Total).toMoney;
                    Row["Remarks"].Value = S.StructureCollection[i].Remarks;
                    Row["ProductID"].ValueAsDouble = S.StructureCollection[i].ProductID;
                    Row["ProductPrice"].Value = Veltalix.Double.Source(S.StructureCollection[i].ProductPrice).toMoney;
                }
            }

            // Totals are recomputed after loading, so txtTotal and txtTotalFinal match the loaded
            // rows.
            this.OnBaseStatistics();
            this.DataTable.Refresh();
        }

        //设置开始前事先做好相应的操作
        override protected void OnBaseSetting()
        {
            base.OnBaseSetting();
        }

        //统计合计信息
        override protected void OnBaseStatistics()
        {
            base.OnBaseStatistics();

            // Both sums are reset before the loop, so each call recomputes the totals from all
            // rows.
            this.DataTable.Statistics["Amount"].ValueAsDouble = 0;
            this.DataTable.Statistics["Total"].ValueAsDouble = 0;

            for (int i = 0; i < this.DataTable.Rows.Count; i++)
            {
                this.DataTable.Statistics["Amount"].ValueAsDouble += this.DataTable.Rows[i]["Amount"].ValueAsDouble;
                this.DataTable.Statistics["Total"].ValueAsDouble += this.DataTable.Rows[i]["Total"].ValueAsDouble;
            }

            this.DataTable.Statistics["Total"].Value = Veltalix.Double.Source(this.DataTable.Statistics["Total"].ValueAsDouble).toMoney;

            this.txtTotal.Text = this.DataTable.Statistics["Total"].Value;
            // txtTotalFinal is overwritten with the raw sum as well; with line totals 37.5 and 12,
            // both boxes get the toMoney text of 49.5.
            this.txtTotalFinal.Text = this.DataTable.Statistics["Total"].Value;
        }

        //查看视图时对视图的加载
        override protected void OnBaseViewLoad()
        {
            base.OnBaseViewLoad();
        }

        /// <summary>
        /// Fills the client lookup view with every client that GetDatasByKey matches for the typed
        /// name, showing payables as money.
        /// </summary>
        override protected void OnBaseUpdateClient()
        {
            base.OnBaseUpdateClient();

            this.ClientDataTableView.View.ItemSelectClear();
            this.ClientDataTableView.View.Rows.Clear();

            string Name=this.txtClientName.Text.Trim();

            using (Veltalix.Data.Tables.Client.ExecutionExp C=new Veltalix.Data.Tables.Client.ExecutionExp(this.ConnStr))
            {
                C.GetDatasByKey(Name);

                for(int i=0;i<C.StructureCollection.Count;i++)
                {
                    this.ClientDataTableView.View.Rows.Add();

                    Row Row=this.ClientDataTableView.View.Rows[this.ClientDataTableView.View.Rows.Count-1];

                    Row["Name"].Value = C.StructureCollection[i].Name;
                    Row["Tel"].Value = C.StructureCollection[i].Tel;
                    Row["Address"].Value = C.StructureCollection[i].Address;
                    Row["Payables"].Value = Veltalix.Double.Source(C.StructureCollection[i].Payables).toMoney;
                }
            }

            this.ClientDataTableView.View.Refresh();
        }

        //统计金额等
        override protected void OnBaseStatisticsMoney()
        {
            //应收
            double A = Veltalix.String.Source(this.txtAccountsBefore.Text.Trim()).toDouble;
            // Balance after = balance before + amount due - cash; for 10, 49.5 and 40 that gives
            // 19.5.
            double B = Veltalix.String.Source(this.txtTotalFinal.Text.Trim()).toDouble;
            double C = Veltalix.String.Source(this.txtCash.Text.Trim()).toDouble;

            //应收
            this.txtAccountsAfter.Text = Veltalix.Double.Source(A + B - C).toMoney;
        }

        /// <summary>
        /// Sets the control's name and scaling and attaches PTTicket_Load to the Load event.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.Name = "PTTicket";
            this.Load += new System.EventHandler(this.PTTicket_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void PTTicket_Load(object sender, EventArgs e)
        {
        }
    }
}
