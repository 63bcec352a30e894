/*
 * Login dialog that builds its controls in Init. On OK it checks the typed user name and password
 * against the Admin row loaded for that name. On a match it records UserName and closes with
 * DialogResult.OK; otherwise it shows a message and stays open. Cancel closes it through the
 * button's DialogResult.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ixvodex
{
    /// <summary>
    /// 登录：用户名和密码对照Admin表
    /// </summary>
    public class FrmLogin : Form
    {
        private readonly TextBox txtUserName = new TextBox { Name = "txtUserName", Location = new Point(90, 20), Width = 160 };
        private readonly TextBox txtPassword = new TextBox { Name = "txtPassword", Location = new Point(90, 55), Width = 160, UseSystemPasswordChar = true };
        private readonly Label labMessage = new Label { Name = "labMessage", Location = new Point(20, 88), Size = new Size(240, 18), ForeColor = Color.Red };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "登录", Location = new Point(90, 112) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "取消", Location = new Point(175, 112), DialogResult = DialogResult.Cancel };

        /// <summary>登录成功的用户名</summary>
        public string UserName { get; private set; }

        /// <summary>
        /// Must run once before the form is shown, because the controls and the OK handler exist
        /// only after it.
        /// </summary>
        public void Init()
        {
            Text = "用户登录";
            ClientSize = new Size(280, 150);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            Controls.Add(new Label { Text = "用户名:", Location = new Point(20, 23), AutoSize = true });
            Controls.Add(new Label { Text = "密码:", Location = new Point(20, 58), AutoSize = true });
            Controls.AddRange(new Control[] { txtUserName, txtPassword, labMessage, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += btnOK_Click;
            // Stays "" unless a login succeeds.
            UserName = "";
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Only the name is trimmed; the password is compared exactly as typed.
            string name = txtUserName.Text.Trim();
            if (name == "" || txtPassword.Text == "")
            {
                labMessage.Text = "请输入用户名和密码";
                return;
            }
            // Reads Pub.Strings.ConnectionString, which must hold the database connection before
            // OK is pressed.
            using (var admin = new Veltalix.Data.Tables.Admin.ExecutionExp(Pub.Strings.ConnectionString))
            {
                admin.GetDataByUserName(name);
                // The loaded UserName and Password must both equal what was typed, compared
                // case-sensitively.
                if (admin.Structure.UserName != name || admin.Structure.Password != txtPassword.Text)
                {
                    labMessage.Text = "用户名或密码错误";
                    return;
                }
            }
            UserName = name;
            // Setting DialogResult closes a form shown with ShowDialog and becomes the value it
            // returns.
            DialogResult = DialogResult.OK;
        }
    }
}
