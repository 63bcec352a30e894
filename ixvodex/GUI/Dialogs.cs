/*
 * Desktop widgets: a panel that lays its tiles out on a grid, a dimming mask, and a dialog base
 * whose OK button keeps to the bottom-right corner. TilesPanel recomputes every child's bounds
 * whenever its children change, filling each column from top to bottom before moving right.
 * SettingDialog and GUIDialog extend Dialog.
 */
using System.Drawing;
using Ly.GUI;

namespace ixvodex.GUI
{
    /// <summary>
    /// 磁贴面板：按磁贴类型把磁贴排进网格，一列排满再排下一列
    /// </summary>
    public class TilesPanel : Ly.GUI.Object
    {
        /// <summary>
        /// Cell side and spacing in pixels; one cell plus one gap is a 69-pixel step.
        /// </summary>
        private const int Unit = 59;
        private const int Gap = 10;

        /// <summary>每种磁贴占用的列数和行数</summary>
        private static Size CellsOf(Tiles.TilesTypes type)
        {
            // Normal, and any type not listed, takes 2x2 cells.
            switch (type)
            {
                case Tiles.TilesTypes.Small: return new Size(1, 1);
                case Tiles.TilesTypes.Big: return new Size(2, 3);
                case Tiles.TilesTypes.Huge: return new Size(2, 4);
                default: return new Size(2, 2);
            }
        }

        protected override void OnChildrenChanged()
        {
            // A fresh ly_TilesSite is made each time, so every change lays all tiles out again
            // from the first cell.
            var site = new ly_TilesSite();
            // Counts the rows that fit the height, at least 4. A 700-pixel panel gives (700 - 10)
            // / 69 = 10 rows; a 200-pixel one gives 2, raised to 4. Four is the height of the
            // tallest tile, so every tile has a start row.
            int rows = System.Math.Max((Height - Gap) / (Unit + Gap), 4);
            foreach (Ly.GUI.Object o in Children)
            {
                // Children that are not Tiles are laid out as Normal.
                Size c = CellsOf(o is Tiles ? ((Tiles)o).TilesType : Tiles.TilesTypes.Normal);
                bool placed = false;
                // Columns are scanned left to right without limit, and rows top to bottom. The
                // first position that checkSite accepts is taken and passed to fillSite.
                for (int x = 0; !placed; x++)
                    for (int y = 0; y <= rows - c.Height && !placed; y++)
                        if (site.checkSite(x, y, c.Width, c.Height))
                        {
                            site.fillSite(x, y, c.Width, c.Height);
                            // Spans include the inner gaps, so a 2x2 tile at cell (1, 2) lands at
                            // left 79, top 148, with size 128x128.
                            o.SetBounds(Gap + x * (Unit + Gap), Gap + y * (Unit + Gap), c.Width * Unit + (c.Width - 1) * Gap, c.Height * Unit + (c.Height - 1) * Gap);
                            placed = true;
                        }
            }
        }
    }

    /// <summary>
    /// 遮罩：对话框打开时盖住整个界面
    /// </summary>
    public class Mask : Ly.GUI.Panel
    {
        public Mask(Manager manager)
        {
            // Black at alpha 150 of 255. The size is taken from the manager once, at construction.
            BackgroundColor = Color.FromArgb(150, Color.Black);
            SetBounds(0, 0, manager.Width, manager.Height);
        }
    }

    /// <summary>
    /// 对话框：背景图和右下角的确定按钮
    /// </summary>
    public class Dialog : Ly.GUI.Object
    {
        private class Button : Ly.GUI.Panel
        {
            protected override void OnPaintBackground(Graphics g)
            {
                base.OnPaintBackground(g);
                g.DrawRectangle(Pens.Gray, 0, 0, Width - 1, Height - 1);
                using (var f = new Font("宋体", 9))
                    g.DrawString(Text, f, Brushes.Black, (Width - g.MeasureString(Text, f).Width) / 2, 7);
            }
        }

        public Dialog()
        {
            ButtonOK = new Button { Text = "确定", BackgroundColor = Color.WhiteSmoke };
            Children.Add(ButtonOK);
        }

        public Ly.GUI.Panel ButtonOK { get; private set; }

        public override void SetBounds(int x, int y, int width, int height)
        {
            base.SetBounds(x, y, width, height);
            // The button is 80x28, with its right edge 20 pixels and its bottom 17 pixels inside
            // the dialog, and it is placed again on each resize.
            ButtonOK.SetBounds(width - 100, height - 45, 80, 28);
        }
    }

    /// <summary>
    /// 系统设置对话框：显示版本
    /// </summary>
    public class SettingDialog : Dialog
    {
        public SettingDialog(string version)
        {
            var label = new Ly.GUI.Label { Text = "当前版本: V" + version, Location = new Point(30, 70) };
            Children.Add(label);
        }
    }

    /// <summary>
    /// 选择对话框
    /// </summary>
    public class GUIDialog : Dialog
    {
        public enum Results { OK, Cancel }
    }
}
