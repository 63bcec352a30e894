/*
 * Turns the base ticket form into a "TH" ticket by overriding its hook methods. It resets the form
 * for a new ticket and recomputes the balance after the ticket. On saving, it writes one stock
 * record per product row as goods coming in (In, not Out). When the final total and the cash
 * differ, it adds a client ledger entry for the difference. A nonzero cash amount is recorded as
 * an outlay.
 */
using System;
using System.Windows.Forms;
using Veltalix;
using Veltalix.UI;
using Veltalix.Data;
using Veltalix.Data.Tables;
using Veltalix.UI.Table;
using Veltalix.UI.Ticket;

namespace Veltalix.UI.Tiles.Ticket
{
	/// <summary>
	/// 退货小票.
	/// 继承PTTicket，接口完全同PT，只需要重写某些方法实现功能就可以了。
	/// </summary>
	public class THTicket : PTTicket
	{
		/// <summary>
		/// 加载小票类型信息
		/// </summary>
		protected override void OnBaseLoad()
		{
			// OnBaseHistory passes this value to LoadData, so history lists only "TH" tickets;
			// GetNewCode below receives the same literal.
			base.TicketType = "TH";
		}

		/// <summary>
		/// 开始新建小票动作
		/// </summary>
		protected override void OnBaseAddNewReceipt()
		{
			// Selection is cleared before the rows are removed. Every field then returns to blank
			// or zero defaults, and one empty line is added for input.
			DataTable.ItemSelectClear();
			DataTable.Rows.Clear();

			txtTicketNumber.Text = base.GetNewCode("TH");
			txtClientName.Text = "";
			txtClientTel.Text = "";
			txtClientAddress.Text = "";
			txtAccountsBefore.Text = "0.00";
			txtTotal.Text = "0.00";
			txtTotalFinal.Text = "0.00";
			txtCash.Text = "";
			txtAccountsAfter.Text = "0.00";
			txtDateTimePicker.Value = System.DateTime.Now;
			this.EditMode();
			this.OnBaseAddLine();
		}


		/// <summary>
		/// B类表格初始化
		/// </summary>
		protected override void OnBaseDataTableColumnsInit()
		{
			base.OnBaseDataTableColumnsInit();
			// With the save button hidden, the renamed submit button is the remaining way to
			// commit this ticket.
			base.toolSave.Visible = false;
			base.toolSubmit.Text = "确认退货";
		}


		/// <summary>
		/// 历史小票加载方法
		/// </summary>
		protected override void OnBaseHistory()
		{
			base.LoadData(base.TicketType);
		}


		/// <summary>
		/// 统计金钱方法
		/// </summary>
		protected override void OnBaseStatisticsMoney()
		{
			// The final total is taken off the previous balance and the cash is added back.
			// Example: before 100.00, final 30.00, cash 10.00 gives 100 − 30 + 10 = 80.00.
			double accounts_before = String.Source(txtAccountsBefore.Text.Trim()).toDouble;
			double total_final = String.Source(txtTotalFinal.Text.Trim()).toDouble;
			double cash = String.Source(txtCash.Text.Trim()).toDouble;

			txtAccountsAfter.Text = Double.Source(accounts_before - total_final + cash).toMoney;
		}


		/// <summary>
		/// 保存产品出进库记录
		/// </summary>
		protected override void OnBaseSaveStock()
		{
			for (int i = 0; i < this.DataTable.Rows.Count; i++)
			{
				Row row = this.DataTable.Rows[i];

				// Rows whose ProductID reads as 0 are skipped by the check below, so they write no
				// stock record.
				long id = row["ProductID"].ValueAsLong;
				string receipt = this.txtTicketNumber.Text.Trim();
				string client = this.txtClientName.Text.Trim();
				string summary;
				if (client == "")
					client = "散户";
				summary = "[" + client + "]" + "退货";

				if (id != 0)
				{
					// Amount goes into In with Out fixed at 0. After each insert, that product's
					// stock is recalculated, so every valid row opens two connections.
					using (Veltalix.Data.Tables.ProductStock.Execution exec = new Veltalix.Data.Tables.ProductStock.Execution(this.ConnStr))
					{
						exec.Structure.Date = Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
						exec.Structure.In = row["Amount"].ValueAsDouble;
						exec.Structure.Out = 0d;
						exec.Structure.ProductID = id.ToString();
						exec.Structure.Remarks = "";
						exec.Structure.SellCode = receipt;
						exec.Structure.Summary = summary;
						exec.Structure.Time = Time.Now.toCommonFormatString;
						exec.Structure.UserName = "管理员";
						exec.Add();
					}
					using (Veltalix.Data.Tables.Product.ExecutionExp exp = new Veltalix.Data.Tables.Product.ExecutionExp(this.ConnStr))
					{
						exp.StockRecalculatedByID(id);
					}
				}
			}
		}


		/// <summary>
		/// 保存客户往来账记录
		/// </summary>
		protected override void OnBaseSaveClientAccounts()
		{
			string name = this.txtClientName.Text.Trim();
			if (name == "")
				name = "散户";

			string receipt = this.txtTicketNumber.Text.Trim();
			string summary;

			summary = "[" + name + "]" + "退货";
			// The summary names only the first row's product and adds a suffix when there are two
			// or more rows. An empty ticket keeps just the bracketed client name.
			if (this.DataTable.Rows.Count > 0)
				summary = summary + "," + this.DataTable.Rows[0]["ProductName"].Value;
			if (this.DataTable.Rows.Count > 1)
				summary = summary + "等";

			double total_final = String.Source(txtTotalFinal.Text.Trim()).toDouble;
			double cash = String.Source(txtCash.Text.Trim()).toDouble;
			// No ledger entry is made when total and cash are equal. Total 50 with cash 30 records
			// Paid 20; total 30 with cash 50 records Payables 20. The client's payables are then
			// recalculated from ClientID.
			if (total_final != cash)
			{
				using (Veltalix.Data.Tables.ClientAccounts.Execution exec = new Veltalix.Data.Tables.ClientAccounts.Execution(this.ConnStr))
				{
					exec.Structure.ClientID = ClientID;
					exec.Structure.Date = Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
					if (total_final > cash)
					{
						exec.Structure.Paid = total_final - cash;
						exec.Structure.Payables = 0d;
					}
					else
					{
						exec.Structure.Paid = 0d;
						exec.Structure.Payables = cash - total_final;
					}
					exec.Structure.Receipt = receipt;
					exec.Structure.Remarks = "";
					exec.Structure.Summary = summary;
					exec.Structure.Time = Time.Now.toCommonFormatString;
					exec.Add();
				}
				using (Veltalix.Data.Tables.Client.ExecutionExp exec = new Veltalix.Data.Tables.Client.ExecutionExp(this.ConnStr))
				{
					exec.PayablesRecalculatedByID(ClientID);
				}
			}
		}


		/// <summary>
		/// 保存财务往来账记录
		/// </summary>
		protected override void OnBaseSaveAccounts()
		{
			string name = this.txtClientName.Text.Trim();
			if (name == "")
				name = "散户";

			string receipt = this.txtTicketNumber.Text.Trim();
			string summary;

			summary = "[" + name + "]" + "退货";
			if (this.DataTable.Rows.Count > 0)
				summary = summary + "," + this.DataTable.Rows[0]["ProductName"].Value;
			if (this.DataTable.Rows.Count > 1)
				summary = summary + "等";

			double cash = String.Source(txtCash.Text.Trim()).toDouble;
			// Cash of exactly zero writes nothing. Otherwise the whole cash amount is stored as
			// Outlay with Income 0, under a fixed category.
			if (cash != 0d)
			{
				using (Veltalix.Data.Tables.Accounts.ExecutionExp exec = new Veltalix.Data.Tables.Accounts.ExecutionExp(this.ConnStr))
				{
					exec.Structure.Category = "主营业务收入";
					exec.Structure.Date = Time.Source(this.txtDateTimePicker.Value).toCommonFormatDateString;
					exec.Structure.Income = 0d;
					exec.Structure.Outlay = cash;
					exec.Structure.Receipt = receipt;
					exec.Structure.Remarks = "";
					exec.Structure.Summary = summary;
					exec.Structure.Time = Time.Now.toCommonFormatString;
					exec.Add();
				}
			}
		}
	}
}
