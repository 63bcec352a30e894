/*
 * Runs the application's main window. On load it restarts itself elevated when the user is not an
 * administrator, opens the System, Plugs and Reg JSON files through JsonFileWithEncryption,
 * connects the TCP client, and builds a self-drawn Ly.GUI scene on top of panTiles. A one-shot
 * timer then calls CheckAct, which picks the edition from Client.Edition, writes the matching
 * connection settings, checks activation with the server or the local Reg file, asks for a login
 * and finally calls TilesLoad. TilesLoad creates one tile per configured plug and wires the tile's
 * Click and LyProc events back to this form. Clicking a tile shows its MainPanel, and LyProc
 * answers the tile's queries from the JSON state shared through Pub.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Security.Principal;

using Ly;
using Veltalix.Data;
using Veltalix.Data.Tables;
using Veltalix.Net;
using Veltalix.IO;
using Veltalix.IO.Encryption;
using Veltalix.UI.Tiles;
using Ly.GUI;
using Veltalix.Hardware;
using ixvodex.GUI;

namespace ixvodex
{
    /// <summary>
    /// 系统命令执行类
    /// </summary>
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Cursor position inside the debug title bar when the drag starts; label1_MouseMove
        /// measures every move against it.
        /// </summary>
        private System.Drawing.Point debugPoint;
        /// <summary>
        /// Number of tile rows that fit vertically. FrmMain_Load sets it from the client height,
        /// and AddTiles uses it as the limit of its row search.
        /// </summary>
        private int tilesYCross = 0;
        /// <summary>
        /// Occupancy grid that AddTiles queries with checkSite and updates with fillSite, so no two
        /// tiles are placed on the same cells.
        /// </summary>
        private ly_TilesSite tilesSite=new ly_TilesSite();
        /// <summary>
        /// Side length in pixels of one tile cell. AddTiles adds a 10-pixel gap between cells, so
        /// neighbouring cells are 69 pixels apart.
        /// </summary>
        private int tilesUnit= 59;
        private ly_Debug debug;
        /// <summary>
        /// True from a left-button press on the debug title bar until the button is released; while
        /// it is true, mouse moves drag panDebug.
        /// </summary>
        private bool debugMove = false;
        #region GUI构件
        private Ly.GUI.Manager gUI;
        private TilesPanel gTiles;
        private Ly.GUI.Panel gHead;
        private Ly.GUI.Label gLabel01;
        private Ly.GUI.Label glabName;
        private Ly.GUI.Panel gRight;
        private Ly.GUI.Panel gPwd;
        private Ly.GUI.Panel gSetting;
        private Ly.GUI.Panel gInfo;
        private Mask gMask;
        private GUI.Dialog gInfoDig;
        private SettingDialog gSettingDig;
        private Ly.GUI.Label gLabInfo;

        /// <summary>
        /// Hover flags for the three right-hand buttons. The MouseHover and MouseLeave handlers set
        /// and clear them, and the Paint handlers read them to choose between the normal and the
        /// highlighted drawing.
        /// </summary>
        private bool gPwdOver = false;
        private bool gSettingOver = false;
        private bool gInfoOver = false;
        #endregion

        public FrmMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Both cleanup calls sit inside one try block. If TcpClient was never created because
        /// loading failed early, or gTiles is still null because GUILoad never ran, the exception
        /// is swallowed and shutdown continues.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                Pub.App.TcpClient.Close();
                gTiles.Dispose();
            }
            catch (Exception) { }
            //关所当前程序
            FormClosing -= FrmMain_FormClosing;
            // The handler removes itself first because Application.Exit raises FormClosing again
            // on the open forms, and without the removal it would run again. Environment.Exit then
            // ends the whole process, including any foreground threads that are still running.
            Application.Exit();
            Environment.Exit(0);
        }
        #region GUI部分 自绘
        private void GUILoad()
        {
            // The path stored under Setting.BackgroundImage may start with the "%LocalPath%\"
            // token. Replace turns that token into the program directory, and new Bitmap throws if
            // the resulting file is missing.
            string vFile = ((Json)Pub.Jsons.System).Object.Objects["Setting"].Items["BackgroundImage"].Value;
            vFile = vFile.Replace("%LocalPath%\\", Pub.Strings.LocalPath);

            // Every element created below is a child of this manager and is drawn inside panTiles.
            // All positions come from gUI.Width and gUI.Height, so they are fixed once, at load
            // time.
            gUI = new Manager(panTiles);

            gUI.BackgroundImage = new Bitmap(vFile);
            //上
            gHead = new Ly.GUI.Panel();
               // Header strip 30 pixels high across the full width, in 100/255-alpha white. Its
               // user-name label is moved to the right end of the "登录用户:" caption so the two read
               // as one line.
               gHead.BackgroundColor = Color.FromArgb(100, Color.White);
               gHead.SetBounds(0, 0, gUI.Width, 30);
               gUI.Children.Add(gHead);
               gLabel01 = new Ly.GUI.Label();
                   gLabel01.Text = "登录用户:";
                   gLabel01.Location = new Point(8, 8);
                   gHead.Children.Add(gLabel01);
                   glabName = new Ly.GUI.Label();
                       glabName.Text = "未登录";
                       glabName.ForeColor = Color.Blue;
                       glabName.Location= new Point(gLabel01.Rectangle.Right, 8);
                       gHead.Children.Add(glabName);
            //左
            gTiles = new TilesPanel();
               // The tile area starts below the header and leaves the right-most 70 pixels free
               // for the button column.
               gTiles.SetBounds(0, gHead.Height, gUI.Width - 70, gUI.Height - gHead.Height);
               gUI.Children.Add(gTiles);
            //右
            gRight = new Ly.GUI.Panel();
               gRight.Paint += new Ly.GUI.Object.PaintEventHandler(gRight_Paint);
               // Button column 70 wide and 224 tall, centred vertically: (H-224)/2. Its three
               // 64x64 buttons sit at y 10, 80 and 150, so the last one ends at 214, inside the
               // 224 height.
               gRight.SetBounds(gUI.Width - 70, (gUI.Height-224) / 2, 70, 224);
               gUI.Children.Add(gRight);
                    //密码修改按钮
                    gPwd = new Ly.GUI.Panel();
                       gPwd.Paint += new Ly.GUI.Object.PaintEventHandler(gPwd_Paint);
                       gPwd.Click += new Ly.GUI.Object.MouseEventHandler(gPwd_Click);
                       gPwd.MouseHover += new Ly.GUI.Object.MouseEventHandler(gPwd_MouseHover);
                       gPwd.MouseLeave += new Ly.GUI.Object.MouseEventHandler(gPwd_MouseLeave);
                       gPwd.SetBounds(5, 10, 64, 64);
                       gRight.Children.Add(gPwd);
                    //系统设置按钮
                    gSetting = new Ly.GUI.Panel();
                       gSetting.Paint += new Ly.GUI.Object.PaintEventHandler(gSetting_Paint);
                       gSetting.Click += new Ly.GUI.Object.MouseEventHandler(gSetting_Click);
                       gSetting.MouseHover += new Ly.GUI.Object.MouseEventHandler(gSetting_MouseHover);
                       gSetting.MouseLeave += new Ly.GUI.Object.MouseEventHandler(gSetting_MouseLeave);
                       gSetting.SetBounds(5, 80, 64, 64);
                       gRight.Children.Add(gSetting);
                    //关于按钮
                       gInfo = new Ly.GUI.Panel();
                       gInfo.Paint += new Ly.GUI.Object.PaintEventHandler(gInfo_Paint);
                       gInfo.Click += new Ly.GUI.Object.MouseEventHandler(gInfo_Click);
                       gInfo.MouseHover += new Ly.GUI.Object.MouseEventHandler(gInfo_MouseHover);
                       gInfo.MouseLeave += new Ly.GUI.Object.MouseEventHandler(gInfo_MouseLeave);
                       gInfo.SetBounds(5, 150, 64, 64);
                       gRight.Children.Add(gInfo);
            // 遮罩
            gMask = new Mask(gUI);
               gMask.Visible = false;
               gUI.Children.Add(gMask);
                //关于对话框
                gInfoDig = new ixvodex.GUI.Dialog();
                gInfoDig.Paint += new Ly.GUI.Object.PaintEventHandler(gInfoDig_Paint);
                gInfoDig.ButtonOK.Click += new Ly.GUI.Object.MouseEventHandler(gInfoDigButtonOK_Click);
                // The dialog is centred as (W-480)/2, (H-302)/2. For example, with W=984 and H=581
                // the dialog goes to (252, 139).
                gInfoDig.SetBounds((gUI.Width - 480)/2, (gUI.Height - 302) /2, 480, 302);
                gInfoDig.BackgroundImage = ixvodex.Properties.Resources.Dialog;
                gInfoDig.Visible = false;
                gUI.Children.Add(gInfoDig);
                //系统设置对话框
                Json.ObjectIntegrated oCli = ((Json)Pub.Jsons.System).Object.Objects["Client"];
                // The settings dialog receives Client.Ver from System.json when it is constructed,
                // so a version change made later is not reflected in it.
                gSettingDig = new ixvodex.GUI.SettingDialog(oCli.Items["Ver"].Value);
                gSettingDig.Paint += new Ly.GUI.Object.PaintEventHandler(gSettingDig_Paint);
                gSettingDig.ButtonOK.Click += new Ly.GUI.Object.MouseEventHandler(ButtonOK_Click);
                gSettingDig.SetBounds((gUI.Width - 480) / 2, (gUI.Height - 302) / 2, 480, 302);
                gSettingDig.BackgroundImage = ixvodex.Properties.Resources.Dialog;
                gSettingDig.Visible = false;
                gUI.Children.Add(gSettingDig);
                //反色信息提示
                gLabInfo = new Ly.GUI.Label();
                   gLabInfo.AutoSize = false;
                   gLabInfo.Padding.Left = 10;
                   gLabInfo.Padding.Top = 12;
                   // Centred 420x38 overlay in 200-alpha black with white text. CheckAct shows it
                   // while activation is being checked and hides it afterwards.
                   gLabInfo.SetBounds((gUI.Width - 420) / 2, (gUI.Height - 38) / 2, 420,38);
                   gLabInfo.ForeColor = Color.White;
                   gLabInfo.BackgroundColor = Color.FromArgb(200, Color.Black);
                   gLabInfo.Visible = false;
                   gUI.Children.Add(gLabInfo);
        }
        /// <summary>
        /// 单击选择改变类型
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gTypeDig_DialogResult(GUIDialog sender, GUIDialog.Results e)
        {
            
        }

        /// <summary>
        /// 系统设置对话框关闭按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonOK_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            // Closing the settings dialog also hides the mask, which returns the tile area to
            // normal view.
            gMask.Visible = false;
            gSettingDig.Visible = false;
        }

        private void gSettingDig_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // The icon is drawn at y=-10 so it rises above the dialog's top edge, and the 12-point
            // bold title starts at x=55, just to the right of the icon.
            g.DrawImage(Properties.Resources.Setting, 0, -10, 64, 64);
            g.DrawString("系统设置", new Font("宋体", 12, FontStyle.Bold), Brushes.Black, 55, 14);
        }


        /// <summary>
        /// 关于对话框关闭按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gInfoDigButtonOK_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gMask.Visible = false;
            gInfoDig.Visible = false;
        }

        private void gInfoDig_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.DrawImage(Properties.Resources.Info, 0, -10, 64, 64);
            Json.ObjectIntegrated jClient = ((Json)Pub.Jsons.System).Object.Objects["Client"];
            g.DrawString("关于 "+ jClient.Items["Name"].Value, 
                new Font("宋体", 12, FontStyle.Bold), 
                Brushes.Black, 55, 14);
            Bitmap bmpLogo= Properties.Resources.logo;
            // Only the right two-thirds of the logo bitmap are copied, and they are drawn at the
            // same scale. For a 300-pixel-wide logo, source x 100..300 is drawn 200 pixels wide
            // starting at (7, 55).
            g.DrawImage(bmpLogo, new Rectangle(7, 55, (bmpLogo.Width / 3 * 2), bmpLogo.Height),
                new Rectangle((bmpLogo.Width / 3), 0, bmpLogo.Width / 3*2, bmpLogo.Height), GraphicsUnit.Pixel);

            // The text column starts at x=155 and moves down 30 pixels per line, so the six lines
            // land at y 58, 88, 118, 148, 178 and 208.
            int left = 155;
            int top = 58;
            int diff = 30;

            Font f9 = new Font("宋体", 9);
            g.DrawString(jClient.Items["Name"].Value + " V" + jClient.Items["Ver"].Value, f9, Brushes.Black, left, top);
            top += diff;
            g.DrawString("基于 " + Pub.App.AssemblyTitle + " 技术构架", f9, Brushes.Black, left, top);
            top += diff;
            g.DrawString("内核版本 " + Pub.App.AssemblyVersion + " 开发代号 " + Pub.App.DevelopmentCode, f9, Brushes.Black, left, top);
            top += diff;
            g.DrawString("程序内核由 示例软件工作室 开发并提供技术支持", f9, Brushes.Black, left, top);
            top += diff;
            g.DrawString(Pub.App.AssemblyCopyright, f9, Brushes.Black, left, top);
            top += diff;
            g.DrawString("更多信息可登陆www.vendor.example查看", f9, Brushes.Black, left, top);
        }

        private void gInfo_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            // Showing the mask along with the dialog keeps the dialog in front of a covered
            // background until its OK button hides both.
            gMask.Visible = true;
            gInfoDig.Visible = true;
        }
        private void gSetting_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gMask.Visible = true;
            gSettingDig.Visible = true;
        }
        private void gInfo_MouseLeave(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gInfoOver = false;
            // Refresh repaints only this button, so gInfo_Paint runs again with the new value of
            // gInfoOver.
            gInfo.Refresh();
        }

        private void gInfo_MouseHover(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gInfoOver = true;
            gInfo.Refresh();
        }
        private void gSetting_MouseLeave(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gSettingOver = false;
            gSetting.Refresh();
        }

        private void gSetting_MouseHover(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gSettingOver = true;
            gSetting.Refresh();
        }
        private void gInfo_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // In the highlighted state a translucent pill is drawn under the caption. It is made
            // of two half-discs of diameter 20 at x=2 and x=42 joined by a rectangle from x=12 to
            // x=52, so it spans x 2..62 and y 40..60.
            if (gInfoOver)
            { 
                g.DrawImage(Properties.Resources.Info_Over, 0, 0, 64, 64);
                Brush b = new SolidBrush(Color.FromArgb(150,Color.White));
                g.FillPie(b, new Rectangle(2, 40, 20, 20), 90, 180);
                g.FillRectangle(b, new Rectangle(12, 40, 40, 20));
                g.FillPie(b, new Rectangle(42, 40, 20, 20), 270, 180);
                g.DrawString("软件信息", this.Font ,Brushes.Blue, 7, 44);
            }
            else
            {
                g.DrawImage(Properties.Resources.Info, 0, 0, 64, 64);
            }
        }
        private void gSetting_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // Uses the same highlighted drawing as gInfo_Paint, with the settings icon and
            // caption.
            if (gSettingOver)
            {
                g.DrawImage(Properties.Resources.Setting_Over, 0, 0, 64, 64);
                Brush b = new SolidBrush(Color.FromArgb(150, Color.White));
                g.FillPie(b, new Rectangle(2, 40, 20, 20), 90, 180);
                g.FillRectangle(b, new Rectangle(12, 40, 40, 20));
                g.FillPie(b, new Rectangle(42, 40, 20, 20), 270, 180);
                g.DrawString("系统设置", this.Font, Brushes.Blue, 7, 44);
            }
            else
            {
                g.DrawImage(Properties.Resources.Setting, 0, 0, 64, 64);
            }
        }
        /// <summary>
        /// 鼠标离开
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gPwd_MouseLeave(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gPwdOver = false;
            gPwd.Refresh();
        }
        /// <summary>
        /// 鼠标滑过
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gPwd_MouseHover(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            gPwdOver = true;
            gPwd.Refresh();
        }

        private void gPwd_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            // An empty Session.Login means no one is logged in. The login form must succeed first;
            // if it is cancelled, the method returns without opening the password form.
            if (((Json)Pub.Jsons.Session).Object.Items["Login"].Value == "")
            {
                FrmLogin f = new FrmLogin();
                f.Init();
                if (f.ShowDialog() == DialogResult.OK)
                {
                    glabName.Text = f.UserName;
                    glabName.ForeColor = Color.DarkGreen;
                    ((Json)Pub.Jsons.Session).Object.Items["Login"].Value = f.UserName;
                }
                else
                {
                    return;
                }
            }
            FrmPwd fp = new FrmPwd();
            // The password form gets the logged-in user name. That is either the name stored
            // earlier or the one just entered above.
            fp.Init(((Json)Pub.Jsons.Session).Object.Items["Login"].Value);
            fp.ShowDialog();
        }
        /// <summary>
        /// 绘制密码修改按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gPwd_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            // Uses the same hover pill drawing as the other two buttons, with the password icon
            // and caption.
            if (gPwdOver)
            {
                g.DrawImage(Properties.Resources.Pwd_Over, 0, 0, 64, 64);
                Brush b = new SolidBrush(Color.FromArgb(150, Color.White));
                g.FillPie(b, new Rectangle(2, 40, 20, 20), 90, 180);
                g.FillRectangle(b, new Rectangle(12, 40, 40, 20));
                g.FillPie(b, new Rectangle(42, 40, 20, 20), 270, 180);
                g.DrawString("修改密码", this.Font ,Brushes.Blue, 7, 44);
            }
            else
            {
                g.DrawImage(Properties.Resources.Pwd, 0, 0, 64, 64);
            }
        }

        /// <summary>
        /// 绘制右方菜单单按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gRight_Paint(Ly.GUI.Object sender, Ly.GUI.EventArgs.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            using (Brush b = new SolidBrush(Color.FromArgb(100, Color.White)))
            {
                // The panel is drawn with a rounded left side only. Quarter discs of diameter 10
                // at the top-left and bottom-left corners are joined by a 5-pixel strip, and the
                // main rectangle from x=5 fills the rest up to the right edge.
                g.FillPie(b, new Rectangle(0, 0, 10, 10), 180, 90);
                g.FillRectangle(b, new Rectangle(0, 5, 5, gRight.Height - 11));
                g.FillPie(b, new Rectangle( 0, gRight.Height-11, 10, 10), 90, 90);
                g.FillRectangle(b, new Rectangle(5,0 , gRight.Width -5, gRight.Height - 1));
            }
        }
        #endregion
        #region 程序载入
        /// <summary>
        /// 窗口装载
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FrmMain_Load(object sender, EventArgs e)
        {
            //提升系统权限
            WindowsPrincipal principal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
            // When the process lacks the Administrator role, it starts ixvodex.exe from LocalPath
            // with the "runas" verb, which asks Windows for elevation. A failed start, for example
            // a declined prompt, is swallowed, and this unelevated instance exits in both cases.
            if (!principal.IsInRole(WindowsBuiltInRole.Administrator))
            {
                Process procStart = new Process();
                ProcessStartInfo procinfo = new ProcessStartInfo();
                procinfo.WorkingDirectory = Pub.Strings.LocalPath;
                procinfo.FileName = "ixvodex.exe";
                procinfo.Verb = "runas";
                try
                {
                    procStart.StartInfo = procinfo;
                    procStart.Start();
                }
                catch (Exception) { }
                Environment.Exit(0);
            }
            // The debug writer must exist before the JSON loads and the TCP setup, because
            // TcpClient_ConnectError and TilesLoad both write to it.
            debug = new ly_Debug(txtDebug);
            panMain.Visible = false;
            // Pub.Jsons.System, Plug and Reg are loaded here, before the shared try block. The
            // timer, GUILoad and the LyProc handler all read them later.
            Pub.Jsons.System = new JsonFileWithEncryption(Pub.Strings.LocalPath + "System.json");
            Pub.Jsons.Plug = new JsonFileWithEncryption(Pub.Strings.LocalPath + @"Plugs\Plugs.json");

            Pub.Jsons.Reg = new JsonFileWithEncryption(Pub.Strings.LocalPath + "Reg.json");

            //设置Debug窗口
            try
            {
                Json.ObjectIntegrated jClient = ((Json)Pub.Jsons.System).Object.Objects["Client"];
                // The debug panel is shown, and debug output is switched on, only when
                // Client.Debug is exactly "1"; any other value hides and disables it.
                panDebug.Visible = jClient.Items["Debug"].Value == "1";
                debug.Worked = jClient.Items["Debug"].Value == "1";

                this.Text = jClient.Items["Name"].Value + " V" + jClient.Items["Ver"].Value;
                string sHost = ((Json)Pub.Jsons.System).Object.Objects["Server"].Items["Host"].Value;
                // Server.Port is stored as text and converted to an integer here. Any missing key
                // or conversion failure in this block shows the exception text and ends the
                // process.
                int iPort = Veltalix.String.Source(((Json)Pub.Jsons.System).Object.Objects["Server"].Items["Port"].Value).toInteger;

                Pub.App.TcpClient = new Veltalix.Net.TcpClient();
                Pub.App.TcpClient.HeartBeat = 10000;
                // Connection failures are reported only through the debug window and do not stop
                // startup. The Binary protocol's GetNewFile callback chooses where a received file
                // is written.
                Pub.App.TcpClient.ConnectError += new TcpClient.ConnectErrorEventHandler(TcpClient_ConnectError);
                Binary bProtocol = new Binary();
                bProtocol.GetNewFile += new Veltalix.Net.Base.GetNewFileEventHandler(bProtocol_GetNewFile);
                Pub.App.TcpClient.Connect(sHost, iPort, bProtocol);
               
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                Application.Exit();
                Environment.Exit(0);
            }

            // The form is made visible and DoEvents is pumped so that panTiles has its docked size
            // before GUILoad sizes every element from gUI.
            panTiles.Dock = DockStyle.Fill;
            this.Visible = true;       
            Application.DoEvents();
            Activate();
            GUILoad();
            // Counts how many 59-pixel rows fit below a 50-pixel margin. With the designer's
            // 611-pixel client height this gives (611-50)/59 = 9.
            tilesYCross = (this.DisplayRectangle.Height - 50) / tilesUnit;
            // The timer is started last because its handler, CheckAct, uses gLabInfo and glabName,
            // which GUILoad creates.
            timer1.Start();
        }

        void TcpClient_ConnectError(object sender, TcpClient.TcpClientErrorEventArgs e)
        {
            debug.setDebug(e.Exception.Message);
        }

       /// <summary>
        /// 加载页面
        /// </summary>
        private void TilesLoad()
        {
            debug.setDebug("Ready to load plugs...");
            try
            {
                // Each child object of Plugs describes one plug. Path gives the assembly file, Mud
                // gives the full type name to instantiate, Tiles gives the size, and Title gives
                // the caption.
                Json.ObjectIntegrated oPlugs = ((Json)Pub.Jsons.Plug).Object.Objects["Plugs"];
                for (int i = 0; i <oPlugs.Objects.Count; i++)
                {
                    string sFile = oPlugs.Objects[i].Items["Path"].Value;
                    sFile = sFile.Replace("%LocalPath%\\",Pub.Strings.LocalPath);
                    debug.setDebug("Load plug [" + oPlugs.Objects[i].Name + "]:[" + oPlugs.Objects[i].Items["Mud"].Value + "] from [" + sFile + "]...", true, true);

                    Ly.GUI.Tiles.TilesTypes type;
                    // Any Tiles value other than Normal, Big, Small or Huge, including an empty
                    // one, falls back to Normal.
                    switch (oPlugs.Objects[i].Items["Tiles"].Value)
                    {
                        case ("Normal"):
                            type = Ly.GUI.Tiles.TilesTypes.Normal;
                            break;
                        case ("Big"):
                            type = Ly.GUI.Tiles.TilesTypes.Big;
                            break;
                        case ("Small"):
                            type = Ly.GUI.Tiles.TilesTypes.Small;
                            break;
                        case ("Huge"):
                            type = Ly.GUI.Tiles.TilesTypes.Huge;
                            break;
                        default:
                            type = Ly.GUI.Tiles.TilesTypes.Normal;
                            break;
                    }

                    string sMud = oPlugs.Objects[i].Items["Mud"].Value;
                    
                    bool isFind = false;
                    // LoadFile needs an absolute path. The "%LocalPath%\" replacement above
                    // provides one when the configured path uses that token.
                    Assembly asTemp = Assembly.LoadFile(sFile);

                    Type[] plugTypes = asTemp.GetTypes();
                    for (int j = 0; j < plugTypes.Length; j++)
                    {
                        debug.setDebug("Check[" + plugTypes[j].ToString() + "]...", false,false);
                        // Only the first type whose FullName equals Mud exactly is used. The match
                        // must have a public parameterless constructor and derive from
                        // Veltalix.UI.Tiles.Base, otherwise CreateInstance or the cast throws.
                        if (plugTypes[j].FullName == sMud)
                        {
                            debug.setDebug("Found...", false,false);
                            isFind = true;
                            Veltalix.UI.Tiles.Base tiles = (Veltalix.UI.Tiles.Base)Activator.CreateInstance(plugTypes[j]);
                            tiles.LyProc += new Veltalix.UI.Tiles.Base.LyProcEventHandler(tiles_LyProc);
                            tiles.Click += new Ly.GUI.Object.MouseEventHandler(bTiles_Click);
                            // TilesType is set before Init, while Name and Text are assigned only
                            // after Init.
                            tiles.TilesType = type;
                            tiles.Init();
                            tiles.Name = oPlugs.Objects[i].Name;
                            tiles.Text = oPlugs.Objects[i].Items["Title"].Value;
                            gTiles.Children.Add(tiles);
                            break;
                        }
                    }
                    if (!isFind)
                    {
                        debug.setDebug("Not Found", false,true);
                    }
                    else
                    {
                        debug.setDebug("OK", false,true);
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
                Application.Exit();
            }
            debug.setDebug("Plugs all loaded!");
        }

        void bTiles_Click(Ly.GUI.Object sender, Ly.GUI.EventArgs.MouseEventArgs e)
        {
            // This is the same login gate as gPwd_Click. A cancelled login leaves the tile
            // unopened.
            if (((Json)Pub.Jsons.Session).Object.Items["Login"].Value == "")
            {
                FrmLogin f = new FrmLogin();
                f.Init();
                if (f.ShowDialog() == DialogResult.OK)
                {
                    glabName.Text = f.UserName;
                    glabName.ForeColor = Color.DarkGreen;
                    ((Json)Pub.Jsons.Session).Object.Items["Login"].Value = f.UserName;
                }
                else
                {
                    return;
                }
            }
            Veltalix.UI.Tiles.Base tiles = (Veltalix.UI.Tiles.Base)sender;
            // panMain was added to the form before panTiles, so it sits above it in z-order.
            // Docking it to Fill covers the tile screen. Clearing its controls first means only
            // the clicked tile's MainPanel is shown.
            panMain.Visible = true;panMain.Dock = DockStyle.Fill;
            panMain.Controls.Clear();
            panMain.Controls.Add(tiles.MainPanel);
            tiles.MainPanel.Dock = DockStyle.Fill;
        }

        void bProtocol_GetNewFile(object sender, Veltalix.Net.Base.ProtocolStringEventArgs e)
        {
            // Every file announced by the protocol is written to the same path, Downloads\sss.exe
            // under LocalPath, so each new file replaces the previous one.
            e.Content = Pub.Strings.LocalPath +@"Downloads\sss.exe";
        }

        /// <summary>
        /// 组件属性操作
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tiles_LyProc(object sender, LyProcEventArgs e)
        {
            // This is the tiles' query channel. A tile sets Message and Name, and this handler
            // writes the answer into e.Value. Unknown names throw or return whatever the JSON
            // library yields; message types without a case leave Value unchanged.
            switch (e.Message)
            {
                case LyProcMessages.Print:
                    break;
                case (LyProcMessages.GetSetNode):
                    // Setting and Connection values have their "%LocalPath%\" token expanded into
                    // the program directory. Server and Client values are returned exactly as
                    // stored.
                    e.Value = ((Json)Pub.Jsons.System).Object.Objects["Setting"].Items[e.Name].Value.Replace("%LocalPath%\\",Pub.Strings.LocalPath);
                    break;
                case LyProcMessages.Event:
                    break;
                case (LyProcMessages.GetSrvNode):
                    e.Value = ((Json)Pub.Jsons.System).Object.Objects["Server"].Items[e.Name].Value;
                    break;
                case LyProcMessages.ChangeToMain:
                    break;
                case (LyProcMessages.GetRunPath):
                    // Only "Download" and "Local" are recognised; any other name leaves e.Value as
                    // the tile set it.
                    switch (e.Name)
                    {
                        case "Download":
                            e.Value = Pub.Strings.LocalPath + @"Downloads\";
                            break;
                        case "Local":
                            e.Value = Pub.Strings.LocalPath;
                            break;
                        default:
                            break;
                    }
                    break;
                case (LyProcMessages.GetConnNode):
                    e.Value = ((Json)Pub.Jsons.System).Object.Objects["Connection"].Items[e.Name].Value.Replace("%LocalPath%\\", Pub.Strings.LocalPath);
                    break;
                case LyProcMessages.GetPage:
                    break;
                case LyProcMessages.ChangePage:
                    // A ChangePage with an empty Name hides panMain, which brings the tile screen
                    // back into view.
                    if (e.Name == "")
                    {
                        panMain.Visible = false;
                    }
                    break;
                case LyProcMessages.GetClientNode:
                    e.Value = ((Json)Pub.Jsons.System).Object.Objects["Client"].Items[e.Name].Value;
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// 动态添加一个按钮
        /// </summary>
        /// <param name="cx">组件宽度(1-2)</param>
        /// <param name="cy">组件高度(1-4)</param>
        /// <param name="cp">面板物件</param>
        private void AddTiles(int cx, int cy, System.Windows.Forms.Panel cp)
        {
            //寻找最适合位置

            int x = 0;
            // Scans columns from x=0 to the right. In each column it tries rows 0 to
            // tilesYCross-cy from the top and uses the first spot that tilesSite reports free.
            bool isOK = false;
            while (!isOK)
            {
                for (int j = 0; j <= tilesYCross - cy; j++)
                {
                    if (tilesSite.checkSite(x, j, cx, cy))
                    {
                        cp.BackColor = Color.LightBlue;
                        // A block spans cx cells plus the gaps between them. For cx=2 the width is
                        // 59*2 + 10 = 128 pixels.
                        cp.Size=new Size((tilesUnit * cx) + (cx - 1) * 10, (tilesUnit * cy ) + (cy - 1 ) * 10);
                        // Cells are 69 pixels apart, starting at (10, 40). For example, x=1 and
                        // j=2 place the block at (79, 178).
                        cp.Location=new Point(10 + x * (tilesUnit + 10), 40 + j * (tilesUnit + 10));
                        cp.Visible = true;
                        panTiles.Controls.Add(cp);
                        // The cells are marked as taken right after placement, so the next call
                        // will skip them.
                        tilesSite.fillSite(x, j, cx, cy);
                        isOK = true;
                        break;
                    }
                }
                x++;
            }
        }
        /// <summary>
        /// 计数器 1秒一次 注册相关
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void timer1_Tick(object sender, EventArgs e)
        {
            // The timer is stopped first so CheckAct runs only once. Its modal dialogs keep
            // pumping messages, and a running timer would start more checks.
            timer1.Stop();
            CheckAct(((Json)Pub.Jsons.System).Object.Objects["Client"].Items["Edition"].Value);
        }

        /// <summary>
        /// 绘图动作处理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FrmMain_Paint(object sender, PaintEventArgs e)
        {
        }
        /// <summary>
        /// 重绘相关面板
        /// </summary>
        /// <param name="eg">GDI画图</param>
        private void RePaint(Graphics eg)
        {
        }
        #region Debug处理

        #region debug主板
        /// <summary>
        /// Debug按下
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void label1_MouseDown(object sender, MouseEventArgs e)
        {
            // Only the left button starts a drag. debugPoint stores the grab position relative to
            // the title label.
            if (e.Button == MouseButtons.Left)
            {
                debugMove = true;
                debugPoint = e.Location;
            }
        }
        /// <summary>
        /// Debug移动
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void label1_MouseMove(object sender, MouseEventArgs e)
        {
            if (debugMove)
            {
                // The label moves with the panel, so e.Location keeps being measured against the
                // grab point. Pressing at (100,10) and moving to (130,15) shifts the panel by
                // (+30,+5), which puts the grab point back under the cursor.
                panDebug.Location = new Point(panDebug.Left + (e.X - debugPoint.X), panDebug.Top + (e.Y - debugPoint.Y));
            }
        }
        /// <summary>
        /// Debug松开
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void label1_MouseUp(object sender, MouseEventArgs e)
        {
            debugMove = false;
        }
        #endregion
        #endregion
        /// <summary>
        /// 绘制处理
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void panTiles_Paint(object sender, PaintEventArgs e)
        {
            RePaint(e.Graphics);
        }

        private void panTiles_Resize(object sender, EventArgs e)
        {
            using (Graphics g = panTiles.CreateGraphics()) RePaint(g);
        }


        private void FrmMain_KeyDown(object sender, KeyEventArgs e)
        {
        }

        private void panLogin_Paint(object sender, PaintEventArgs e)
        {
        }

        protected override void WndProc(ref  Message m)
        {
            switch (m.Msg)
            {
                // 0x0006 is the Win32 WM_ACTIVATE message. Its number is cleared to 0 before the
                // base class sees it, so the form's normal activation handling does not run for
                // this message.
                case 0x0006:
                    m.Msg = 0;
                    break;
                default:
                    break;
            }
            base.WndProc(ref m);

        }

        private void CheckAct(string RegType)
        {
            gLabInfo.Text="正在验证激活信息...";
            gLabInfo.Visible = true;
            string checkKey = "";
            byte[] ks = null;
            int iActType=0;
            string sConn = "";
            // The edition string chooses the hardware key source, the key seed, the database
            // connection name and the activation type sent to the server. Any value other than
            // Key1 to Key4 ends the process immediately.
            switch (RegType)
            {
                case ("Key1"):
                    checkKey = Pub.GetFirstHardKey();
                    ks = System.Text.Encoding.ASCII.GetBytes("KEY1_SEED_PLACEHOLDER");
                    sConn = "Access";
                    iActType = 1;
                    Pub.App.Release = "单机版";
                    break;
                case ("Key2"):
                    checkKey = Pub.GetLocalHardKey();
                    ks = System.Text.Encoding.ASCII.GetBytes("KEY2_SEED_PLACEHOLDER");
                    sConn = "Access";
                    iActType = 2;
                    Pub.App.Release = "随身版";
                    break;
                case ("Key3"):
                    checkKey = Pub.GetFirstHardKey();
                    ks = System.Text.Encoding.ASCII.GetBytes("KEY3_SEED_PLACEHOLDER");
                    sConn = "SQLServer";
                    iActType = 3;
                    Pub.App.Release = "联网版";
                    break;
                case ("Key4"):
                    checkKey = Pub.GetFirstHardKey();
                    ks = System.Text.Encoding.ASCII.GetBytes("KEY4_SEED_PLACEHOLDER");
                    sConn = "SQLServer";
                    iActType = 4;
                    Pub.App.Release = "旗舰版";
                    break;
                default:
                    Environment.Exit(0);
                    break;
            }
            ((Json)Pub.Jsons.System).Object.Objects["Connection"].Items["Type"].Value = sConn;
            ((Json)Pub.Jsons.System).Object.Objects["Connection"].Items["String"].Value =((Json)Pub.Jsons.System).Object.Objects["Connection"].Items[sConn].Value;
            Pub.Jsons.System.SaveToFile();

            // Here the bare "%LocalPath%" token is replaced, without a trailing backslash, unlike
            // the "%LocalPath%\" replacements used elsewhere in this form.
            Pub.Strings.ConnectionString = ((Json)Pub.Jsons.System).Object.Objects["Connection"].Items[sConn].Value.Replace("%LocalPath%", Pub.Strings.LocalPath);
            string HexKey = "";
            
            string hsn = getHardSerialNumber(checkKey);
            bool gotIt = false;
            // The seed bytes in ks are transformed with the hardware serial hsn and then written
            // out as two hex digits per byte; a byte of 5 becomes "05". The resulting HexKey is
            // the value expected both in Reg.json and from the registration dialog.
            XorKeyPositioning.Encryption(hsn, ref ks);
            for (int i = 0; i < ks.Length; i++)
            {
                HexKey += ((Veltalix.Integer)(int)ks[i]).toHex.PadLeft(2,'0');
            }
            using (Json jxSend = new Json())
            {//通过以上途径获得服务器验证
                using (Json jx = new Json())
                {
                    jxSend.Items["TransNumber"].Value = 9.ToString();
                    jxSend.Items["HardID"].Value = hsn;
                    jxSend.Items["ActType"].Value = iActType.ToString();
                    string host = ((Json)Pub.Jsons.System).Object.Objects["Server"].Items["Host"].Value;
                    int port = Veltalix.String.Source(((Json)Pub.Jsons.System).Object.Objects["Server"].Items["Port"].Value).toInteger;
                    // Sends transaction 9 with the hardware ID and the activation type. A Status
                    // of "1" in the reply activates the copy. If the server answers with any other
                    // status, the local Reg check is not tried.
                    if (Pub.GetServerRequest(host, port, jxSend, jx))
                    {
                        if (jx.Items["Status"].Value == "1")
                        {
                            gotIt = true;
                        }
                    }
                    else {//服务器请求失败，则从本地进行验证
                        // This fallback runs only when the server request itself fails. It
                        // compares the key saved under the serial and the edition in Reg.json with
                        // HexKey.
                        string k = ((Json)Pub.Jsons.Reg).Objects[hsn].Items[RegType].Value;
                        if (k == HexKey) gotIt = true;
                    }
                }
            }
            // The registration dialog keeps reopening until a key is accepted. A key is accepted
            // when it equals HexKey or when the dialog reports Reged; it is then saved to
            // Reg.json. Cancelling calls Pub.Exit.
            while (!gotIt)
            {
                using (RegDialog rDig = new RegDialog())
                {
                    rDig.Init(hsn, RegType);
                    if (rDig.ShowDialog() == DialogResult.OK)
                    {
                        if ((rDig.Key == HexKey)||(rDig.Reged))
                        {
                            gotIt = true;
                            ((Json)Pub.Jsons.Reg).Objects[hsn].Items[RegType].Value = rDig.Key;
                            Pub.Jsons.Reg.SaveToFile();
                            if (rDig.Offline)
                                MessageBox.Show("恭喜您，激活成功!");
                        }
                        else
                        {
                            MessageBox.Show("激活信息有误，请重新激活!");
                        }
                    }
                    else
                    {                        
                        Pub.Exit();
                    }
                }
            }
            gLabInfo.Visible = false;
            //修改标题
            Json.ObjectIntegrated jClient = ((Json)Pub.Jsons.System).Object.Objects["Client"];
            // After activation the window title gets the edition name chosen in the switch above,
            // for example "Name V1.0 [单机版]".
            this.Text = jClient.Items["Name"].Value + " V" + jClient.Items["Ver"].Value + 
                " [" + Pub.App.Release + "]";
            //登录
            if (((Json)Pub.Jsons.Session).Object.Items["Login"].Value == "")
            {
                FrmLogin f = new FrmLogin();
                f.Init();
                if (f.ShowDialog() == DialogResult.OK)
                {
                    glabName.Text = f.UserName;
                    glabName.ForeColor = Color.DarkGreen;
                    ((Json)Pub.Jsons.Session).Object.Items["Login"].Value = f.UserName;
                }
            }
            // Unlike gPwd_Click, tiles are loaded here even when the login is cancelled. Such a
            // login is asked for again by bTiles_Click when a tile is clicked.
            TilesLoad();
        }
        /// <summary>
        /// 获取硬件序列号
        /// </summary>
        /// <param name="HardNumber">硬件密串</param>
        /// <returns></returns>
        private string getHardSerialNumber(string HardNumber)
        {
            string hstr = "";
            // A 40-character key is read as 20 hex bytes in groups of four digits, and the two
            // bytes in each group change places. For example, "41424344" becomes "BADC". A key of
            // any other length is passed through unchanged, and the result is trimmed in both
            // cases.
            if (HardNumber.Length == 40)
            {
                for (int i = 0; i < HardNumber.Length; i += 4)
                {
                    hstr += ((char)Veltalix.Integer.SourceFromHex(HardNumber.Substring(i + 2, 2)).toInteger).ToString() +
                        (char)Veltalix.Integer.SourceFromHex(HardNumber.Substring(i, 2)).toInteger;
                }
            }
            else
            {
                hstr = HardNumber;
            }
            hstr = hstr.Trim();
            return hstr;
        }
        #endregion
    }
}
