/*
 * Hosts the dealer list. Init builds an SHLB on the tile's "String" connection, registers it as
 * the only panel entry and selects it. Destroy releases it after the base tile is destroyed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Veltalix.UI.Tiles.Dealer.Properties;

namespace Veltalix.UI.Tiles.Dealer
{
	/// <summary>
	/// Dealer Resource Management System.
	/// </summary>
	public class Main : Base
	{
		private SHLB	dealerList;

		public override void Init()
		{
			base.Init();

			Logo = Resources.Logo;

			dealerList = new SHLB();
			dealerList.ConnStr = this.getConnectionVariable("String");
			dealerList.Init();

			MainPanel.Muds.Add("M01", "经销商列表", Resources.Logo, dealerList);

			MainPanel.MudSelect(0);
		}

		protected override Color getTilesBackgroundColor()
		{
			return Veltalix.Integer.SourceFromHex("ff2a292e").toColor;
		}

		public override void Destroy()
		{
			base.Destroy();
			dealerList.Destroy();
		}
	}
}
