/*
 * Sets up the accounts tile. Each of four views gets the tile's "String" connection variable and
 * is initialized, then all four are added to the main panel in order, M01 to M04, and the first is
 * selected.
 */
using System;
using System.Windows.Forms;
using Veltalix.Data.Tables;

namespace Veltalix.UI.Tiles.Accounts
{
    public class Main : Base
    {
        private JRZM todayAccounts;
        private ZRLSZ yesterdayLedger;
        private BYLSZ thisMonthLedger;
        private SYLSZ lastMonthLedger;

        public override void Init()
        {
            base.Init();
            this.Logo = Properties.Resources.Logo;

            todayAccounts = new JRZM();
            todayAccounts.ConnStr = getConnectionVariable("String");
            todayAccounts.Init();

            yesterdayLedger = new ZRLSZ();
            yesterdayLedger.ConnStr = getConnectionVariable("String");
            yesterdayLedger.Init();

            thisMonthLedger = new BYLSZ();
            thisMonthLedger.ConnStr = getConnectionVariable("String");
            thisMonthLedger.Init();

            lastMonthLedger = new SYLSZ();
            lastMonthLedger.ConnStr = getConnectionVariable("String");
            lastMonthLedger.Init();

            MainPanel.Muds.Add("M01", "今日账目", Properties.Resources._1501_A, todayAccounts);
            MainPanel.Muds.Add("M02", "昨日流水账", Properties.Resources._1501_A, yesterdayLedger);
            MainPanel.Muds.Add("M03", "本月流水账", Properties.Resources._1501_A, thisMonthLedger);
            MainPanel.Muds.Add("M04", "上月流水账", Properties.Resources._1501_A, lastMonthLedger);
            // Index 0 is the first entry added, M01.
            MainPanel.MudSelect(0);
        }

        protected override System.Drawing.Color getTilesBackgroundColor()
        {
            // Convert.ToInt32 with base 16 reads the eight hex digits as a 32-bit pattern, so
            // values above int.MaxValue become negative ints; FromArgb splits that int into alpha,
            // red, green and blue bytes.
            return System.Drawing.Color.FromArgb(Convert.ToInt32("ffd24726", 16));
        }

        public override void Destroy()
        {
            base.Destroy();

            todayAccounts.Destroy();
        }
    }
}
