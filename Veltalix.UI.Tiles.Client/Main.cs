/*
 * Hosts the client list. Init builds a KHLB on the tile's "String" connection, registers it as
 * the only panel entry and selects it.
 */
using System;
using System.Drawing;

namespace Veltalix.UI.Tiles.Client
{
    /// <summary>
    /// 客户管理
    /// </summary>
    public class Main : Base
    {
        private KHLB clientList;

        public override void Init()
        {
            base.Init();
            Logo = Properties.Resources.Logo;

            clientList = new KHLB();
            clientList.ConnStr = getConnectionVariable("String");
            clientList.Init();

            MainPanel.Muds.Add("M01", "客户列表", Properties.Resources.Logo, clientList);
            MainPanel.MudSelect(0);
        }

        protected override Color getTilesBackgroundColor()
        {
            return Veltalix.Integer.SourceFromHex("ff008a00").toColor;
        }

        public override void Destroy()
        {
            base.Destroy();
            clientList.Destroy();
        }
    }
}
