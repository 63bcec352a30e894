/*
 * Fills the purchase-ticket hooks of the JHTH base: it sets the ticket type, defines the item grid
 * and writes the records for saving. Rows that have a name but no product ID create that product
 * and receive its new ID; other rows update the product's purchase and sell prices. Each row with
 * an ID adds a stock-in record and recalculates that product's stock. A difference between the
 * ticket total and the cash paid goes to the dealer ledger, and any cash is booked as an outlay.
 * Editing name, amount or price recomputes the row total and the ticket statistics.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using System.ComponentModel;

using WELVIREL.Word;
using Veltalix;
using Veltalix.UI.Ticket;
using Veltalix.UI.Table;
using Veltalix.Data;
using Veltalix.Data.Tables;

namespace Veltalix.UI.Tiles.Purchase
{
	public class JH : JHTH
	{
		/// <summary>
		/// 重载基类事件
		/// </summary>
		protected override void OnBaseLoad()
		{
			// OnBaseHistory passes this same type to LoadData.
			base.TicketType = "JH";
		}
		protected override void OnBaseSaveProduct()
		{
			for (int i = 0; i < base.DataTable.Rows.Count; i++)
			{
				Row r = base.DataTable.Rows[i];
				string id = r["ProductID"].Value;
				string name = r["ProductName"].Value;

				// Made for each row; its first letters fill the initials of a newly created
				// product.
				SimpTradPinYin simp = new SimpTradPinYin();



				// Only rows with a name and an empty ProductID reach the create path; every other
				// row, including one with an empty name, takes the price-update path.
				if (id == "" && name != "")
				{
					using (Data.Tables.Product.ExecutionExp execution = new Data.Tables.Product.ExecutionExp(base.ConnStr))
					{
						execution.GetDataByName(name);
						// An empty Name after the lookup means no product was found, so one is
						// created from the row's unit and prices, with stock 0, safe stock 1,
						// Belong 1 and BelongPath "1".
						if (execution.Structure.Name == "")
						{
							execution.Structure.Name = name;
							execution.Structure.Belong = 1;
							execution.Structure.BelongPath = "1";
							execution.Structure.PurchasePrice = r["Price"].ValueAsDouble;
							execution.Structure.Price = r["SellPrice"].ValueAsDouble;
							execution.Structure.Stock = 0;
							execution.Structure.Unit = r["Unit"].Value;
							execution.Structure.Initials = simp.GetPinYinFirstLetters(name);
                            execution.Structure.SafeStock = 1;
							execution.Add();
						}

						// The product is looked up again after Add to get its ID, which is written
						// into the row so OnBaseSaveStock, which skips rows whose ID is 0, can
						// record it.
						execution.GetDataByName(name);
						r["ProductID"].ValueAsLong = execution.Structure.ID;
					}
				}
				else
				{
					using (Data.Tables.Product.ExecutionExp execution = new Data.Tables.Product.ExecutionExp(base.ConnStr))
					{
						// Finds the product by name and saves the row's purchase and sell prices
						// back by ID.
						execution.GetDataByName(name);
						execution.Structure.PurchasePrice = r["Price"].ValueAsDouble;
						execution.Structure.Price = r["SellPrice"].ValueAsDouble;
						execution.UpdateByID();

					}
				}
			}
		}
		protected override void OnBaseDataTableColumnsInit()
		{
			base.DataTable.Columns.Add("Number", "序号", 60);
			base.DataTable.Columns.Add("ProductName", "名称", 280);
			base.DataTable.Columns.Add("Amount", "数量", 80);
			base.DataTable.Columns.Add("Unit", "单位", 80);
			base.DataTable.Columns.Add("Price", "进货价格", 80);
			base.DataTable.Columns.Add("SellPrice", "销售价格", 80);
			base.DataTable.Columns.Add("Total", "金额", 100);
			base.DataTable.Columns.Add("Remarks", "备注", 150);
			// ProductPrice keeps a hidden copy of the product's stored purchase price when a name
			// is matched; ProductID holds its key.
			base.DataTable.Columns.Add("ProductPrice", "隐藏的原价", 80);
			base.DataTable.Columns.Add("ProductID", "隐藏的索引", 100);

			base.DataTable.Columns["Amount"].Align = HorizontalAlignment.Right;
			base.DataTable.Columns["Price"].Align = HorizontalAlignment.Right;
			base.DataTable.Columns["SellPrice"].Align = HorizontalAlignment.Right;
			base.DataTable.Columns["Total"].Align = HorizontalAlignment.Right;

			base.DataTable.Columns["ProductID"].Visible = false;
			base.DataTable.Columns["ProductPrice"].Visible = false;
			

			// Editing moves from Amount to Price to SellPrice and back to ProductName; Remarks
			// also leads back to ProductName.
			base.DataTable.Columns["Amount"].NextEditColumn = "Price";
			base.DataTable.Columns["Price"].NextEditColumn = "SellPrice";
			base.DataTable.Columns["SellPrice"].NextEditColumn = "ProductName";
			base.DataTable.Columns["Remarks"].NextEditColumn = "ProductName";

			// Number and Total cannot be edited; Total is only computed, in
			// OnBaseItemValueChanged.
			base.DataTable.Columns["Number"].ReadOnly = true;
			base.DataTable.Columns["Total"].ReadOnly = true;

			// Settings, print and save are hidden along with their separators, leaving submit,
			// relabelled as the purchase confirmation.
			base.toolSetting.Visible = false;
			base.toolSettingSeparator.Visible = false;
			base.toolPrint.Visible = false;
			base.toolPrintSeparator.Visible = false;
			base.toolSave.Visible = false;

			base.toolSubmit.Text = "确认进货";
			
			return;
		}
		protected override void OnBaseHistory()
		{
			base.LoadData(base.TicketType);
		}
		protected override void OnBaseStatisticsMoney()
		{
			// Balance after = before + ticket total - cash; for example, 500 + 300 - 200 gives
			// 600.
			double accounts_before = String.Source(base.txtAccountsBefore.Text.Trim()).toDouble;
			double accounts_current = String.Source(base.txtTotalFinal.Text.Trim()).toDouble;
			double cash = String.Source(base.txtCash.Text.Trim()).toDouble;

			base.txtAccountsAfter.Text = Double.Source(accounts_before + accounts_current - cash).toMoney;
		}
		protected override void OnBaseSaveStock()
		{
            for (int i = 0; i < base.DataTable.Rows.Count; i++)
			{
				Row r = base.DataTable.Rows[i];

				long productID = r["ProductID"].ValueAsLong;
				
				// A blank counterpart name becomes 散户; these values are the same for every row of
				// the ticket.
				string client_name = base.txtClientName.Text.Trim();
				if (client_name == "") client_name = "散户";
				string receipt = base.txtTicketNumber.Text.Trim();
				string summary = "向[" + client_name + "]进货";

				// A row whose product ID is 0 gets no stock record.
				if (productID != 0)
				{
					using (Data.Tables.ProductStock.Execution execution = new Data.Tables.ProductStock.Execution(base.ConnStr))
					{
						// The date comes from the picker and the entry time from now; In is the
						// row amount and Out is 0, so each row is a stock-in entry keyed to the
						// ticket number.
						execution.Structure.Date = Time.Source(base.txtDateTimePicker.Value).toCommonFormatDateString;
						execution.Structure.In = r["Amount"].ValueAsDouble;
						execution.Structure.Out = 0;
						execution.Structure.ProductID = productID.ToString();
						execution.Structure.Remarks = "";
						execution.Structure.SellCode = receipt;
						execution.Structure.Summary = summary;
						execution.Structure.Time = Time.Now.toCommonFormatString;
                        execution.Structure.UserName = "管理员";
						execution.Add();
					}
					using (Data.Tables.Product.ExecutionExp execution = new Data.Tables.Product.ExecutionExp(base.ConnStr))
					{
						// Runs once per row, right after that row's stock entry is added.
						execution.StockRecalculatedByID(productID);
					}
				}
				
			}
		}
		protected override void OnBaseSaveClientAccounts()
		{
			double accounts_current = String.Source(base.txtTotalFinal.Text.Trim()).toDouble;
			double cash = String.Source(base.txtCash.Text.Trim()).toDouble;

			// The dealer ledger is written only when the total differs from the cash paid.
			if (accounts_current != cash)
			{
				
				using (Data.Tables.DealerAccounts.Execution execution = new Data.Tables.DealerAccounts.Execution(base.ConnStr))
				{
					execution.Structure.ClientID = base.ClientID;
					execution.Structure.Date = Time.Source(base.txtDateTimePicker.Value).toCommonFormatDateString;
					string client_name = base.txtClientName.Text.Trim();
					if (client_name == "") client_name = "散户";
					string receipt = base.txtTicketNumber.Text.Trim();
					string summary = "向[" + client_name + "]进货";
					// The summary names the first product and appends 等 when there is more than
					// one row.
					if (base.DataTable.Rows.Count > 0) summary += "," + base.DataTable.Rows[0]["ProductName"].Value;
					if (base.DataTable.Rows.Count > 1) summary += "等";
                    // With total 300 and cash 200, Payables is 100 and Paid is 0; with cash 350,
                    // Paid is 50 and Payables is 0.
                    if (accounts_current > cash)
                    {
                        execution.Structure.Paid = 0;
                        execution.Structure.Payables = (accounts_current - cash);
                    }
                    else 
                    {
                        execution.Structure.Paid = (cash - accounts_current);
                        execution.Structure.Payables = 0;
                    }
					execution.Structure.Receipt = receipt;
					execution.Structure.Remarks = "";
					execution.Structure.Summary = summary;
					execution.Structure.Time = Time.Now.toCommonFormatString;
					execution.Add();
				}
				using (Data.Tables.Dealer.ExecutionExp execution = new Data.Tables.Dealer.ExecutionExp(base.ConnStr))
				{
					// After the entry is added, the dealer's payables are recalculated by
					// ClientID.
					execution.PayablesRecalculatedByID(base.ClientID);
				}
				
			}
		}
		protected override void OnBaseSaveAccounts()
		{
			string client_name = base.txtClientName.Text.Trim();
			if (client_name == "") client_name = "散户";
			string receipt = base.txtTicketNumber.Text.Trim();
			string summary = "向[" + client_name + "]进货";
			if (base.DataTable.Rows.Count > 0) summary += "," + base.DataTable.Rows[0]["ProductName"].Value;
			if (base.DataTable.Rows.Count > 1) summary += "等";
			double cash = String.Source(base.txtCash.Text.Trim()).toDouble;

			// Zero cash books nothing; otherwise the whole cash amount is an outlay under 主营业务成本,
			// with income 0.
			if (cash != 0)
			{
				using (Data.Tables.Accounts.ExecutionExp execution = new Data.Tables.Accounts.ExecutionExp(base.ConnStr))
				{
					execution.Structure.Category = "主营业务成本";
					execution.Structure.Date = Time.Source(base.txtDateTimePicker.Value).toCommonFormatDateString;
					execution.Structure.Income = 0;
					execution.Structure.Outlay = cash;
					execution.Structure.Receipt = receipt;
					execution.Structure.Remarks = "";
					execution.Structure.Summary = summary;
					execution.Structure.Time = Time.Now.toCommonFormatString;
					execution.Add();
				}
			}

		}
		protected override void OnBaseItemValueChanged(TableEventArgs e)
		{
			// Events with a negative row or column index are ignored.
			if (e.ColumnIndex < 0 || e.RowIndex < 0) return;
			
			switch (base.DataTable.ColumnSubs[e.ColumnIndex].Name)
			{
				case "ProductName":
					// Read-only rows are left unchanged in all three cases.
					if (!base.DataTable.Rows[e.RowIndex].ReadOnly)
					{
						Row r = base.DataTable.Rows[e.RowIndex];
						// The ID is cleared first, so a name with no product match leaves the row
						// unlinked, and saving then creates that product.
						r["ProductID"].Value = "";

						using (Data.Tables.Product.ExecutionExp execution = new Data.Tables.Product.ExecutionExp(base.ConnStr))
						{
							string name = r[base.DataTable.ColumnSubs[e.ColumnIndex].Name].Value;

							execution.GetDataByName(name);

							if (execution.Structure.Name != "")
							{
								r["ProductID"].ValueAsLong = execution.Structure.ID;
								r["Unit"].Value = execution.Structure.Unit;

								// The stored purchase price goes into the hidden ProductPrice and
								// is copied to Price, both formatted as money.
								r["ProductPrice"].Value = ((Double)execution.Structure.PurchasePrice).toMoney;

								r["Price"].Value = Double.Source(r["ProductPrice"].ValueAsDouble).toMoney;
								r["SellPrice"].Value = ((Double)execution.Structure.Price).toMoney;
								// Total = Amount × Price; 4 at 2.5 gives 10. The ticket statistics
								// are then recomputed.
								r["Total"].Value = Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;
								base.OnBaseStatistics();
							}
						}
					}
					break;

				case "Price":

					if (!base.DataTable.Rows[e.RowIndex].ReadOnly)
					{
						Row r = base.DataTable.Rows[e.RowIndex];

						// Editing the price recomputes the total in the same way, so the change
						// reaches the statistics.
						r["Total"].Value = Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;
						base.OnBaseStatistics();
                        
					}
					break;
				case "Amount":
					if (!base.DataTable.Rows[e.RowIndex].ReadOnly)
					{
						Row r = base.DataTable.Rows[e.RowIndex];

						// Amount edits recompute Total the same way; SellPrice has no case because
						// it is not part of the total.
						r["Total"].Value = Double.Source(r["Amount"].ValueAsDouble * r["Price"].ValueAsDouble).toMoney;
						base.OnBaseStatistics();

					}
					break;
			}

		}
	}
}
