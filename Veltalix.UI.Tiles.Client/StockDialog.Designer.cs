namespace Veltalix.UI.Tiles.Client
{
    partial class StockDialog
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StockDialog));
            this.editPanel2 = new Veltalix.UI.EditPanel();
            this.editPanel3 = new Veltalix.UI.EditPanel();
            this.editPanel4 = new Veltalix.UI.EditPanel();
            this.button2 = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.editPanel1 = new Veltalix.UI.EditPanel();
            this.SuspendLayout();
            // 
            // editPanel2
            // 
            this.editPanel2.AutoEditBoxWidth = true;
            this.editPanel2.Caption = "摘要:";
            this.editPanel2.Description = "(用于日后查询账目用，如结款等，必填)";
            this.editPanel2.EditBoxWidth = 242;
            this.editPanel2.Location = new System.Drawing.Point(30, 75);
            this.editPanel2.Name = "editPanel2";
            this.editPanel2.ReadOnly = false;
            this.editPanel2.Size = new System.Drawing.Size(287, 34);
            this.editPanel2.TabIndex = 2;
            // 
            // editPanel3
            // 
            this.editPanel3.AutoEditBoxWidth = false;
            this.editPanel3.Caption = "账目减免:";
            this.editPanel3.Description = "(用于账目减免，此项不计入现金账目中)";
            this.editPanel3.EditBoxWidth = 69;
            this.editPanel3.Location = new System.Drawing.Point(30, 133);
            this.editPanel3.Name = "editPanel3";
            this.editPanel3.ReadOnly = false;
            this.editPanel3.Size = new System.Drawing.Size(287, 34);
            this.editPanel3.TabIndex = 3;
            this.editPanel3.Load += new System.EventHandler(this.editPanel3_Load);
            // 
            // editPanel4
            // 
            this.editPanel4.AutoEditBoxWidth = false;
            this.editPanel4.Caption = "支付金额:";
            this.editPanel4.Description = "(实际支付的金额，此项将计入现金账目中)";
            this.editPanel4.EditBoxWidth = 69;
            this.editPanel4.Location = new System.Drawing.Point(30, 191);
            this.editPanel4.Name = "editPanel4";
            this.editPanel4.ReadOnly = false;
            this.editPanel4.Size = new System.Drawing.Size(287, 34);
            this.editPanel4.TabIndex = 4;
            // 
            // button2
            // 
            this.button2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button2.Location = new System.Drawing.Point(273, 305);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(80, 25);
            this.button2.TabIndex = 9;
            this.button2.Text = "取消";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // button1
            // 
            this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button1.Location = new System.Drawing.Point(187, 305);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(80, 25);
            this.button1.TabIndex = 8;
            this.button1.Text = "确定";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label1.Location = new System.Drawing.Point(30, 30);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(42, 14);
            this.label1.TabIndex = 10;
            this.label1.Text = "客户:";
            // 
            // label2
            // 
            this.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.label2.Location = new System.Drawing.Point(76, 27);
            this.label2.Name = "label2";
            this.label2.Padding = new System.Windows.Forms.Padding(1, 3, 0, 0);
            this.label2.Size = new System.Drawing.Size(189, 21);
            this.label2.TabIndex = 11;
            this.label2.Text = "label2";
            // 
            // editPanel1
            // 
            this.editPanel1.AutoEditBoxWidth = true;
            this.editPanel1.Caption = "剩余应付:";
            this.editPanel1.Description = "";
            this.editPanel1.EditBoxWidth = 69;
            this.editPanel1.Location = new System.Drawing.Point(30, 251);
            this.editPanel1.Name = "editPanel1";
            this.editPanel1.ReadOnly = true;
            this.editPanel1.Size = new System.Drawing.Size(142, 21);
            this.editPanel1.TabIndex = 12;
            // 
            // StockDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(379, 352);
            this.Controls.Add(this.editPanel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.button2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.editPanel4);
            this.Controls.Add(this.editPanel3);
            this.Controls.Add(this.editPanel2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StockDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "账目结算";
            this.Load += new System.EventHandler(this.StockDialog_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Veltalix.UI.EditPanel editPanel2;
        private Veltalix.UI.EditPanel editPanel3;
        private Veltalix.UI.EditPanel editPanel4;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private Veltalix.UI.EditPanel editPanel1;
    }
}
