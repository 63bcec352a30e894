/*
 * Password change dialog for the user passed to Init. On OK it first checks that the new password
 * is non-empty and typed the same twice. It then loads that user's Admin row, checks the old
 * password and saves the new one with UpdateByID. Any failed check shows a message and leaves the
 * dialog open; success closes it with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ixvodex
{
    /// <summary>
    /// 修改密码：旧密码和两次新密码，保存到Admin表
    /// </summary>
    public class FrmPwd : Form
    {
        private readonly TextBox txtOld = new TextBox { Name = "txtOld", Location = new Point(100, 20), Width = 150, UseSystemPasswordChar = true };
        private readonly TextBox txtNew = new TextBox { Name = "txtNew", Location = new Point(100, 52), Width = 150, UseSystemPasswordChar = true };
        private readonly TextBox txtNew2 = new TextBox { Name = "txtNew2", Location = new Point(100, 84), Width = 150, UseSystemPasswordChar = true };
        private readonly Label labMessage = new Label { Name = "labMessage", Location = new Point(20, 114), Size = new Size(240, 18), ForeColor = Color.Red };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "确定", Location = new Point(90, 138) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "取消", Location = new Point(175, 138), DialogResult = DialogResult.Cancel };
        private string _userName = "";

        /// <summary>
        /// Must run once before showing. It stores the user whose row is changed and builds the
        /// controls and the OK handler.
        /// </summary>
        public void Init(string userName)
        {
            _userName = userName;
            Text = "修改密码 - " + userName;
            ClientSize = new Size(280, 176);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            Controls.Add(new Label { Text = "旧密码:", Location = new Point(20, 23), AutoSize = true });
            Controls.Add(new Label { Text = "新密码:", Location = new Point(20, 55), AutoSize = true });
            Controls.Add(new Label { Text = "确认新密码:", Location = new Point(20, 87), AutoSize = true });
            Controls.AddRange(new Control[] { txtOld, txtNew, txtNew2, labMessage, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += btnOK_Click;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // This check runs before any database access, so a mismatch never loads the row; an
            // empty new password gets the same message.
            if (txtNew.Text == "" || txtNew.Text != txtNew2.Text)
            {
                labMessage.Text = "两次输入的新密码不一致";
                return;
            }
            using (var admin = new Veltalix.Data.Tables.Admin.ExecutionExp(Pub.Strings.ConnectionString))
            {
                admin.GetDataByUserName(_userName);
                // The old password must match the stored one exactly, and the UserName check
                // requires the loaded row to belong to the user from Init.
                if (admin.Structure.UserName != _userName || admin.Structure.Password != txtOld.Text)
                {
                    labMessage.Text = "旧密码错误";
                    return;
                }
                // The new password is set on the loaded Structure and UpdateByID is called, both
                // inside the using block, before admin is disposed.
                admin.Structure.Password = txtNew.Text;
                admin.UpdateByID();
            }
            DialogResult = DialogResult.OK;
        }
    }
}
