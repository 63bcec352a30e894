/*
 * Creates or updates one dealer record from eight text fields. The caller sets ConnStr first.
 * Calling RunAsEdit with an ID loads that record and puts the OK button into update mode;
 * otherwise OK inserts a new record. Each save opens its own ExecutionExp on ConnStr, fills its
 * Structure and disposes it, then closes the dialog through DialogResult.
 */
using System;
using System.Windows.Forms;
using Veltalix.Data.Tables;
using Veltalix.Data.Tables.Dealer;
using WELVIREL.Word;

namespace Veltalix.UI.Tiles.Dealer
{
	public class AddDialog : System.Windows.Forms.Form
	{
		private string _ConnStr;
		private Veltalix.UI.EditPanel editPanel1;
		private Veltalix.UI.EditPanel editPanel2;
		private Veltalix.UI.EditPanel editPanel3;
		private Veltalix.UI.EditPanel editPanel4;
		private Veltalix.UI.EditPanel editPanel5;
		private Veltalix.UI.EditPanel editPanel6;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.Button button3;
		private Veltalix.UI.EditPanel editPanel7;
		private Veltalix.UI.EditPanel editPanel8;

		/// <summary>
		/// Zero means add mode; any other value is the record ID that RunAsEdit loaded and that OK
		/// later updates.
		/// </summary>
		private long _DealerID = 0;

		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public AddDialog()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
		}

		public string ConnStr
		{
			get { return _ConnStr; }
			set { _ConnStr = value; }
		}

		/// <summary>
		/// Must run after ConnStr is set and before the dialog is shown, so the panels and title
		/// already hold the stored values.
		/// </summary>
		public void RunAsEdit(long dealerID)
		{
			_DealerID = dealerID;

			using (Veltalix.Data.Tables.Dealer.ExecutionExp exp = new Veltalix.Data.Tables.Dealer.ExecutionExp(_ConnStr))
			{
				exp.GetDataByID(dealerID);

				editPanel1.Text = exp.Structure.Name;
				editPanel2.Text = exp.Structure.Code;
				editPanel3.Text = exp.Structure.Company;
				editPanel4.Text = exp.Structure.Address;
				editPanel5.Text = exp.Structure.Tel;
				editPanel6.Text = exp.Structure.Fix;
				editPanel7.Text = exp.Structure.QQ;
				editPanel8.Text = exp.Structure.EMail;
			}

			this.Text = "修改信息 - 【" + editPanel1.Text + "】";
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
		}

		private void button2_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes a modal form and tells the caller nothing was saved.
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// An empty trimmed name, or a name already stored in add mode, shows a message and leaves
		/// the dialog open; only a finished save sets DialogResult to OK.
		/// </summary>
		private void button3_Click(object sender, System.EventArgs e)
		{
			SimpTradPinYin sp = new SimpTradPinYin();
			string Name = editPanel1.Text.Trim();
			string Code = editPanel2.Text.Trim();
			string Address = editPanel4.Text.Trim();
			string Company = editPanel3.Text.Trim();
			string Tel = editPanel5.Text.Trim();
			string Fix = editPanel6.Text.Trim();
			string QQ = editPanel7.Text.Trim();
			string EMail = editPanel8.Text.Trim();

			string spellCode;

			if (Name == "")
			{
				MessageBox.Show("请先输入产品名称!");
				return;
			}

			spellCode = sp.GetPinYinFirstLetters(Name);

			if (_DealerID == 0)
			{
				using (Veltalix.Data.Tables.Dealer.ExecutionExp exp = new Veltalix.Data.Tables.Dealer.ExecutionExp(_ConnStr))
				{
					exp.GetDataByName(Name);

					// A name lookup that leaves Structure.Name non-empty is treated as an existing
					// dealer.
					if (exp.Structure.Name != "")
					{
						MessageBox.Show("该产品已经存在!");
						return;
					}

					exp.Structure.Address = Address;
					exp.Structure.Code = Code;
					exp.Structure.Company = Company;
					exp.Structure.EMail = EMail;
					exp.Structure.Fix = Fix;
					exp.Structure.Name = Name;
					// New records start with zero payables.
					exp.Structure.Payables = 0;
					exp.Structure.QQ = QQ;
					exp.Structure.Remarks = "";
					exp.Structure.Tel = Tel;

					exp.Add();
				}
			}
			else
			{
				using (Veltalix.Data.Tables.Dealer.ExecutionExp exp = new Veltalix.Data.Tables.Dealer.ExecutionExp(_ConnStr))
				{
					// Loading first keeps fields this dialog never edits, such as payables, at
					// their stored values when UpdateByID writes the record back.
					exp.GetDataByID(_DealerID);
					exp.Structure.Address = Address;
					exp.Structure.Code = Code;
					exp.Structure.Company = Company;
					exp.Structure.EMail = EMail;
					exp.Structure.Fix = Fix;
					exp.Structure.Name = Name;

					exp.Structure.QQ = QQ;
					exp.Structure.Tel = Tel;

					exp.UpdateByID();
				}
			}

			this.DialogResult = DialogResult.OK;
		}

		private void AddDialog_Load(object sender, System.EventArgs e)
		{

		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows 窗体设计器生成的代码

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddDialog));
			this.editPanel6 = new Veltalix.UI.EditPanel();
			this.editPanel5 = new Veltalix.UI.EditPanel();
			this.editPanel4 = new Veltalix.UI.EditPanel();
			this.editPanel3 = new Veltalix.UI.EditPanel();
			this.editPanel2 = new Veltalix.UI.EditPanel();
			this.editPanel1 = new Veltalix.UI.EditPanel();
			this.button2 = new System.Windows.Forms.Button();
			this.button3 = new System.Windows.Forms.Button();
			this.editPanel7 = new Veltalix.UI.EditPanel();
			this.editPanel8 = new Veltalix.UI.EditPanel();
			this.SuspendLayout();
			// 
			// editPanel6
			// 
			this.editPanel6.AutoEditBoxWidth = true;
			this.editPanel6.Caption = "传真:";
			this.editPanel6.Description = "";
			this.editPanel6.EditBoxWidth = 133;
			this.editPanel6.Location = new System.Drawing.Point(30, 254);
			this.editPanel6.Name = "editPanel6";
			this.editPanel6.ReadOnly = false;
			this.editPanel6.Size = new System.Drawing.Size(178, 21);
			this.editPanel6.TabIndex = 20;
			// 
			// editPanel5
			// 
			this.editPanel5.AutoEditBoxWidth = true;
			this.editPanel5.Caption = "电话:";
			this.editPanel5.Description = "";
			this.editPanel5.EditBoxWidth = 200;
			this.editPanel5.Location = new System.Drawing.Point(30, 210);
			this.editPanel5.Name = "editPanel5";
			this.editPanel5.ReadOnly = false;
			this.editPanel5.Size = new System.Drawing.Size(245, 21);
			this.editPanel5.TabIndex = 19;
			// 
			// editPanel4
			// 
			this.editPanel4.AutoEditBoxWidth = true;
			this.editPanel4.Caption = "地址:";
			this.editPanel4.Description = "";
			this.editPanel4.EditBoxWidth = 318;
			this.editPanel4.Location = new System.Drawing.Point(30, 166);
			this.editPanel4.Name = "editPanel4";
			this.editPanel4.ReadOnly = false;
			this.editPanel4.Size = new System.Drawing.Size(363, 21);
			this.editPanel4.TabIndex = 5;
			// 
			// editPanel3
			// 
			this.editPanel3.AutoEditBoxWidth = true;
			this.editPanel3.Caption = "公司:";
			this.editPanel3.Description = "";
			this.editPanel3.EditBoxWidth = 200;
			this.editPanel3.Location = new System.Drawing.Point(30, 124);
			this.editPanel3.Name = "editPanel3";
			this.editPanel3.ReadOnly = false;
			this.editPanel3.Size = new System.Drawing.Size(245, 21);
			this.editPanel3.TabIndex = 2;
			// 
			// editPanel2
			// 
			this.editPanel2.AutoEditBoxWidth = true;
			this.editPanel2.Caption = "代码:";
			this.editPanel2.Description = "(为产品的辅助代码，如条形码等，无则不填)";
			this.editPanel2.EditBoxWidth = 232;
			this.editPanel2.Location = new System.Drawing.Point(30, 70);
			this.editPanel2.Name = "editPanel2";
			this.editPanel2.ReadOnly = false;
			this.editPanel2.Size = new System.Drawing.Size(277, 34);
			this.editPanel2.TabIndex = 1;
			// 
			// editPanel1
			// 
			this.editPanel1.AutoEditBoxWidth = true;
			this.editPanel1.Caption = "名称:";
			this.editPanel1.Description = "";
			this.editPanel1.EditBoxWidth = 200;
			this.editPanel1.Location = new System.Drawing.Point(30, 30);
			this.editPanel1.Name = "editPanel1";
			this.editPanel1.ReadOnly = false;
			this.editPanel1.Size = new System.Drawing.Size(245, 21);
			this.editPanel1.TabIndex = 0;
			// 
			// button2
			// 
			this.button2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.button2.Location = new System.Drawing.Point(313, 395);
			this.button2.Name = "button2";
			this.button2.Size = new System.Drawing.Size(80, 25);
			this.button2.TabIndex = 21;
			this.button2.Text = "取消";
			this.button2.UseVisualStyleBackColor = true;
			this.button2.Click += new System.EventHandler(this.button2_Click);
			// 
			// button3
			// 
			this.button3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.button3.Location = new System.Drawing.Point(227, 395);
			this.button3.Name = "button3";
			this.button3.Size = new System.Drawing.Size(80, 25);
			this.button3.TabIndex = 22;
			this.button3.Text = "确定";
			this.button3.UseVisualStyleBackColor = true;
			this.button3.Click += new System.EventHandler(this.button3_Click);
			// 
			// editPanel7
			// 
			this.editPanel7.AutoEditBoxWidth = true;
			this.editPanel7.Caption = "QQ:";
			this.editPanel7.Description = "";
			this.editPanel7.EditBoxWidth = 127;
			this.editPanel7.Location = new System.Drawing.Point(30, 298);
			this.editPanel7.Name = "editPanel7";
			this.editPanel7.ReadOnly = false;
			this.editPanel7.Size = new System.Drawing.Size(158, 21);
			this.editPanel7.TabIndex = 23;
			// 
			// editPanel8
			// 
			this.editPanel8.AutoEditBoxWidth = true;
			this.editPanel8.Caption = "EMail:";
			this.editPanel8.Description = "";
			this.editPanel8.EditBoxWidth = 193;
			this.editPanel8.Location = new System.Drawing.Point(30, 342);
			this.editPanel8.Name = "editPanel8";
			this.editPanel8.ReadOnly = false;
			this.editPanel8.Size = new System.Drawing.Size(245, 21);
			this.editPanel8.TabIndex = 24;
			// 
			// AddDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(424, 444);
			this.Controls.Add(this.editPanel8);
			this.Controls.Add(this.editPanel7);
			this.Controls.Add(this.button3);
			this.Controls.Add(this.button2);
			this.Controls.Add(this.editPanel6);
			this.Controls.Add(this.editPanel5);
			this.Controls.Add(this.editPanel4);
			this.Controls.Add(this.editPanel3);
			this.Controls.Add(this.editPanel2);
			this.Controls.Add(this.editPanel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AddDialog";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "添加客户";
			this.Load += new System.EventHandler(this.AddDialog_Load);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
