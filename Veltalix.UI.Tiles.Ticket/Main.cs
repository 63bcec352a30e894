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

		PTTicket c01;
		THTicket c02;

		public override void Init()
		{
			base.Init();

			Logo = Properties.Resources.Logo;

			c01 = new PTTicket();
			c01.MainTiles = this;
			c01.ConnStr = getConnectionVariable("String");
			c01.Init();
			MainPanel.Muds.Add("C01", "销售开票", Properties.Resources.Logo, c01);

			c02 = new THTicket();
			c02.MainTiles = this;
			c02.ConnStr = getConnectionVariable("String");
			c02.Init();
			MainPanel.Muds.Add("C02", "销售退货", Properties.Resources.Logo, c02);

			MainPanel.MudSelect(0);
		}

		protected override Color getTilesBackgroundColor()
		{
			return Veltalix.Integer.SourceFromHex("FF0072C6").toColor;
		}
	}
}
