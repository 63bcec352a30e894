/*
 * Activation dialog that shows the hardware serial and edition passed to Init and takes an
 * activation key. Offline activation only records the key and closes. Online activation sends the
 * serial, edition and key to the server set in the System settings, and closes once the server
 * answers. Reged records whether that answer reported success. The caller reads Key, Offline and
 * Reged after the dialog returns OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Veltalix.IO;

namespace ixvodex
{
    /// <summary>
    /// 激活：显示硬件序列号和版本，输入激活码离线激活，或向服务器申请激活
    /// </summary>
    public class RegDialog : Form
    {
        private readonly TextBox txtSerial = new TextBox { Name = "txtSerial", Location = new Point(100, 20), Width = 260, ReadOnly = true };
        private readonly Label labEdition = new Label { Name = "labEdition", Location = new Point(100, 52), AutoSize = true };
        private readonly TextBox txtKey = new TextBox { Name = "txtKey", Location = new Point(100, 80), Width = 260 };
        private readonly Label labMessage = new Label { Name = "labMessage", Location = new Point(20, 110), Size = new Size(340, 18), ForeColor = Color.Red };
        private readonly Button btnOffline = new Button { Name = "btnOffline", Text = "离线激活", Location = new Point(100, 136), Width = 80 };
        private readonly Button btnOnline = new Button { Name = "btnOnline", Text = "在线激活", Location = new Point(190, 136), Width = 80 };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "退出", Location = new Point(280, 136), Width = 80, DialogResult = DialogResult.Cancel };
        private string _regType = "";

        /// <summary>输入的激活码</summary>
        public string Key { get; private set; }
        /// <summary>是离线激活</summary>
        public bool Offline { get; private set; }
        /// <summary>服务器已确认激活</summary>
        public bool Reged { get; private set; }

        /// <summary>
        /// Must run once before showing. regType is shown as the edition and is later sent, without
        /// "Key", as ActType.
        /// </summary>
        public void Init(string hardSerial, string regType)
        {
            _regType = regType;
            Key = "";
            Text = "软件激活";
            ClientSize = new Size(380, 176);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            txtSerial.Text = hardSerial;
            labEdition.Text = regType;
            Controls.Add(new Label { Text = "硬件序列号:", Location = new Point(20, 23), AutoSize = true });
            Controls.Add(new Label { Text = "版本:", Location = new Point(20, 52), AutoSize = true });
            Controls.Add(new Label { Text = "激活码:", Location = new Point(20, 83), AutoSize = true });
            Controls.AddRange(new Control[] { txtSerial, labEdition, txtKey, labMessage, btnOffline, btnOnline, btnCancel });
            CancelButton = btnCancel;
            btnOffline.Click += btnOffline_Click;
            btnOnline.Click += btnOnline_Click;
        }

        private void btnOffline_Click(object sender, EventArgs e)
        {
            // No check is made here; the trimmed key is simply handed back to the caller.
            Key = txtKey.Text.Trim();
            Offline = true;
            DialogResult = DialogResult.OK;
        }

        private void btnOnline_Click(object sender, EventArgs e)
        {
            Key = txtKey.Text.Trim();
            Offline = false;
            // Both Json objects are disposed when the request finishes.
            using (Json request = new Json())
            using (Json response = new Json())
            {
                request.Items["TransNumber"].Value = "10";
                request.Items["HardID"].Value = txtSerial.Text;
                // Every "Key" in the edition text is removed, so "XKey" becomes "X".
                request.Items["ActType"].Value = _regType.Replace("Key", "");
                request.Items["Key"].Value = Key;
                // Needs Pub.Jsons.System loaded, with a Server object holding Host and Port.
                string host = Pub.Jsons.System.Object.Objects["Server"].Items["Host"].Value;
                // The port text goes through String.toInteger, so an empty or unparsable port
                // becomes 0.
                int port = Veltalix.String.Source(Pub.Jsons.System.Object.Objects["Server"].Items["Port"].Value).toInteger;
                if (!Pub.GetServerRequest(host, port, request, response))
                {
                    labMessage.Text = "无法连接激活服务器，请使用离线激活";
                    return;
                }
                // Any Status other than "1" sets Reged to false.
                Reged = response.Items["Status"].Value == "1";
            }
            // The dialog closes with OK whether or not the server approved, so callers must check
            // Reged.
            DialogResult = DialogResult.OK;
        }
    }
}
