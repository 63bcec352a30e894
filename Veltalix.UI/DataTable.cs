/*
 * Configures a DataGridView subclass in its constructor as a read-only grid with single full-row
 * selection, centered headers, alternating row colors and columns that fill the control width.
 * Automatic column generation is turned off, so callers must still define the columns.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Veltalix.UI
{
    /// <summary>
    /// 自定义DataGridView的类，只需赋值DataSource
    /// </summary>
    public class DataTable : DataGridView
    {
        public DataTable()
        {
            this.ReadOnly = true;

            this.AllowUserToAddRows = false;
            this.AllowUserToDeleteRows = false;
            this.AllowUserToResizeRows = true;
            this.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing; //表头高度不可用
            this.RowHeadersVisible = true; //行表头

            this.RowTemplate.Height = 23;

            this.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.MultiSelect = false;
            this.ClearSelection();

            // header 表头
            this.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

            // row 行
            this.DefaultCellStyle.SelectionBackColor = Color.LightSteelBlue;            
            this.DefaultCellStyle.SelectionForeColor = Color.Black;

            // The alternating style covers rows at odd indexes, so row 0 shows LightGray from the
            // rows default and row 1 shows White.
            this.AlternatingRowsDefaultCellStyle.BackColor = Color.White;
            this.RowsDefaultCellStyle.BackColor = Color.LightGray;

            // columns 列
            this.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            // With generation off, binding a DataSource fills only columns added beforehand,
            // matched to data through their DataPropertyName.
            this.AutoGenerateColumns = false;
            this.AllowUserToResizeRows = false;
            this.AutoGenerateColumns = false;
        }
    }
}
