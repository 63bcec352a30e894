/*
 * Sets up the purchase tile. After the base Init and the logo, it builds a JH panel and a JHTH
 * panel. Each one gets this tile as MainTiles and the connection string from the "String"
 * variable, runs its own Init, and is added to MainPanel.Muds with a code, a caption and the logo.
 * MudSelect(0) then opens one of them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Veltalix.Data;

namespace Veltalix.UI.Tiles.Purchase {
	public class Main : Base {
		public Main() {
		}

		/// <summary>
		/// Passes DirName straight to getDirectory, so code holding this tile can reach it.
		/// </summary>
		public string GetDir
			(
			string DirName
			) {
			return getDirectory( DirName );
		}

		JHTH returnTicket;
		JH purchaseTicket;
		
		public override void Init() {
			base.Init();

			Logo = Properties.Resources.Logo;

            purchaseTicket = new JH();
            purchaseTicket.MainTiles = this;
            purchaseTicket.ConnStr = getConnectionVariable("String");
            purchaseTicket.Init();
            
            MainPanel.Muds.Add(
				"C02"
				, "进货开票"
                , Properties.Resources.Logo
				, purchaseTicket
				);

            returnTicket = new JHTH();
            returnTicket.MainTiles = this;
            returnTicket.ConnStr = getConnectionVariable("String");
            returnTicket.Init();
            
            MainPanel.Muds.Add(
				"C01"
				, "进货退货"
                , Properties.Resources.Logo
				, returnTicket
				);

			MainPanel.MudSelect( 0 );
		}

		protected override Color getTilesBackgroundColor()
		{
			return Veltalix.Integer.SourceFromHex( "FF5230A9" ).toColor;
		}

		public override void Destroy() {
            base.Destroy();
        }
	}
}
