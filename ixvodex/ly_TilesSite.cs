/*
 * Records occupied grid cells as a set of points: a caller asks checkSite whether a cx-by-cy block
 * at (x,y) is free, then claims it with fillSite.
 */
using System.Collections.Generic;
using System.Drawing;

namespace ixvodex
{
    /// <summary>
    /// 磁贴网格：记录已被占用的单元格
    /// </summary>
    public class ly_TilesSite
    {
        private readonly HashSet<Point> _taken = new HashSet<Point>();

        /// <summary>从(x,y)起cx列cy行的单元格是否都空闲</summary>
        public bool checkSite(int x, int y, int cx, int cy)
        {
            // A zero or negative cx or cy checks no cell and gives true.
            for (int i = x; i < x + cx; i++)
                for (int j = y; j < y + cy; j++)
                    if (_taken.Contains(new Point(i, j))) return false;
            return true;
        }

        /// <summary>占用从(x,y)起cx列cy行的单元格</summary>
        public void fillSite(int x, int y, int cx, int cy)
        {
            for (int i = x; i < x + cx; i++)
                for (int j = y; j < y + cy; j++)
                    _taken.Add(new Point(i, j));
        }
    }
}
