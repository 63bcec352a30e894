using System;
using System.Drawing;
using System.Windows.Forms;

using Veltalix.Data;

namespace Veltalix.UI.Tiles.Purchase {
	public class Main : Base {
		public Main() {
		}

		public string GetDir
			(
			string DirName
			) {
			return getDirectory( DirName );
		}

		JHTH c01;
		JH c02;
		
		public override void Init() {
			base.Init();

			Logo = Properties.Resources.Logo;

            c02 = new JH();
            c02.MainTiles = this;
            c02.ConnStr = getConnectionVariable("String");
            c02.Init();
            
            MainPanel.Muds.Add(
				"C02"
				, "进货开票"
                , Properties.Resources.Logo
				, c02
				);

            c01 = new JHTH();
            c01.MainTiles = this;
            c01.ConnStr = getConnectionVariable("String");
            c01.Init();
            
            MainPanel.Muds.Add(
				"C01"
				, "进货退货"
                , Properties.Resources.Logo
				, c01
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
