using System;
using System.Windows.Forms;
using Veltalix.Data.Tables;

namespace Veltalix.UI.Tiles.Accounts
{
    public class Main : Base
    {
        private JRZM cMain;
        private ZRLSZ c02;
        private BYLSZ c03;
        private SYLSZ c04;

        public override void Init()
        {
            base.Init();
            this.Logo = Properties.Resources.Logo;

            cMain = new JRZM();
            cMain.ConnStr = getConnectionVariable("String");
            cMain.Init();

            c02 = new ZRLSZ();
            c02.ConnStr = getConnectionVariable("String");
            c02.Init();

            c03 = new BYLSZ();
            c03.ConnStr = getConnectionVariable("String");
            c03.Init();

            c04 = new SYLSZ();
            c04.ConnStr = getConnectionVariable("String");
            c04.Init();

            MainPanel.Muds.Add("M01", "今日账目", Properties.Resources._1501_A, cMain);
            MainPanel.Muds.Add("M02", "昨日流水账", Properties.Resources._1501_A, c02);
            MainPanel.Muds.Add("M03", "本月流水账", Properties.Resources._1501_A, c03);
            MainPanel.Muds.Add("M04", "上月流水账", Properties.Resources._1501_A, c04);
            MainPanel.MudSelect(0);
        }

        protected override System.Drawing.Color getTilesBackgroundColor()
        {
            return System.Drawing.Color.FromArgb(Convert.ToInt32("ffd24726", 16));
        }

        public override void Destroy()
        {
            base.Destroy();

            cMain.Destroy();
        }
    }
}
