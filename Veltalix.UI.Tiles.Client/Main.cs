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
        private KHLB c01;

        public override void Init()
        {
            base.Init();
            Logo = Properties.Resources.Logo;

            c01 = new KHLB();
            c01.ConnStr = getConnectionVariable("String");
            c01.Init();

            MainPanel.Muds.Add("M01", "客户列表", Properties.Resources.Logo, c01);
            MainPanel.MudSelect(0);
        }

        protected override Color getTilesBackgroundColor()
        {
            return Veltalix.Integer.SourceFromHex("ff008a00").toColor;
        }

        public override void Destroy()
        {
            base.Destroy();
            c01.Destroy();
        }
    }
}
