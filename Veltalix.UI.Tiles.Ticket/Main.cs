/*
 * Sets up the sales tile in the same order as the purchase tile. A PTTicket and a THTicket each
 * get this tile as MainTiles and the "String" connection variable, run their Init, and are added
 * to MainPanel.Muds under C01 and C02. MudSelect(0) then opens one.
 */
using System;
using System.Drawing;

namespace Veltalix.UI.Tiles.Ticket
{
	/// <summary>
	/// 销售开票：销售单(PT)和退货单(TH)
	/// </summary>
	public class Main : Base
	{
		public string GetDir(string DirName)
		{
			return getDirectory(DirName);
		}

		PTTicket ptTicket;
		THTicket thTicket;

		public override void Init()
		{
			base.Init();

			Logo = Properties.Resources.Logo;

			ptTicket = new PTTicket();
			ptTicket.MainTiles = this;
			ptTicket.ConnStr = getConnectionVariable("String");
			ptTicket.Init();
			MainPanel.Muds.Add("C01", "销售开票", Properties.Resources.Logo, ptTicket);

			thTicket = new THTicket();
			thTicket.MainTiles = this;
			thTicket.ConnStr = getConnectionVariable("String");
			thTicket.Init();
			MainPanel.Muds.Add("C02", "销售退货", Properties.Resources.Logo, thTicket);

			MainPanel.MudSelect(0);
		}

		protected override Color getTilesBackgroundColor()
		{
			return Veltalix.Integer.SourceFromHex("FF0072C6").toColor;
		}
	}
}
