/*
 * Pages for preview and printing are drawn by the event handlers, not by this dialog. Init raises
 * PagePrintInit once with no Graphics; its handler can set PageCount on the dialog and TableHeight
 * on the args. Init then fixes one page height and renders each page into a PictureBox in a
 * scrolling stack. Preview and print both go through DrawPage, which raises PagePrint with a page
 * number from 1, the fixed row count and a start position of PageTop.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Veltalix.UI.Ticket
{
    /// <summary>绘制一页时的参数</summary>
    public class PaintViewEventArgs : EventArgs
    {
        public PaintViewEventArgs(Graphics graphics, int page, int rowCount, int verticalPosition)
        {
            Graphics = graphics;
            Page = page;
            RowCount = rowCount;
            VerticalPosition = verticalPosition;
        }

        public Graphics Graphics { get; private set; }
        /// <summary>第几页，从1开始</summary>
        public int Page { get; private set; }
        /// <summary>每页的表格行数</summary>
        public int RowCount { get; private set; }
        /// <summary>当前绘制到的纵坐标</summary>
        public int VerticalPosition { get; set; }
        /// <summary>每页表格部分的高度(由 PagePrintInit 给出)</summary>
        public int TableHeight { get; set; }
    }

    /// <summary>
    /// 打印预览：PagePrintInit 给出页数，PagePrint 绘制每一页；可以打印
    /// </summary>
    public class PrintViewDialog : Form
    {
        public delegate void PagePrintInitHandler(object sender, PaintViewEventArgs e);
        public delegate void PagePrintHandler(object sender, PaintViewEventArgs e);

        public event PagePrintInitHandler PagePrintInit;
        public event PagePrintHandler PagePrint;

        private const int PageTop = 40;
        /// <summary>
        /// Pages stack top to bottom without wrapping, and AutoScroll lets a tall preview scroll.
        /// </summary>
        private readonly FlowLayoutPanel _pages = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false, BackColor = Color.Gray };
        private int _pageHeight;

        public PrintViewDialog()
        {
            PageLeft = 20;
            PageWidth = 780;
            PageCount = 1;
            Size = new Size(860, 700);
            StartPosition = FormStartPosition.CenterScreen;
            var bar = new ToolStrip();
            var print = new ToolStripButton("打印");
            var close = new ToolStripButton("关闭");
            print.Click += (s, e) => Print();
            close.Click += (s, e) => Close();
            bar.Items.AddRange(new ToolStripItem[] { print, close });
            // The fill panel is added before the toolbar; docking places later-added controls
            // first, so the toolbar takes the top edge and the panel gets the rest.
            Controls.Add(_pages);
            Controls.Add(bar);
        }

        public int PageLeft { get; set; }
        public int PageWidth { get; set; }
        public int PageCount { get; set; }
        /// <summary>每页的表格行数</summary>
        private const int RowCount = 10;

        /// <summary>准备预览：程序目录(localPath)和单据类型</summary>
        public void Init(string localPath, string type)
        {
            Text = "打印预览 - " + type;
            // Graphics is null here, so PagePrintInit handlers may only set PageCount and
            // e.TableHeight, not draw.
            var e = new PaintViewEventArgs(null, 0, RowCount, PageTop);
            if (PagePrintInit != null) PagePrintInit(this, e);
            // Fewer than one page becomes one, so the preview always shows a page.
            if (PageCount < 1) PageCount = 1;
            // Example: TableHeight 220 gives 40*2 + 220 + 60 = 360 pixels, the same height for
            // every page.
            _pageHeight = PageTop * 2 + e.TableHeight + 60;
            _pages.Controls.Clear();
            for (int page = 1; page <= PageCount; page++)
                _pages.Controls.Add(new PictureBox { Image = RenderPage(page), SizeMode = PictureBoxSizeMode.AutoSize, Margin = new Padding(10) });
        }

        /// <summary>一页的图像</summary>
        private Bitmap RenderPage(int page)
        {
            var bmp = new Bitmap(PageWidth, _pageHeight);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                DrawPage(g, page);
            }
            return bmp;
        }

        private void DrawPage(Graphics g, int page)
        {
            // Each page gets new args, so a VerticalPosition changed by a handler does not carry
            // over to the next page.
            if (PagePrint != null) PagePrint(this, new PaintViewEventArgs(g, page, RowCount, PageTop));
        }

        private void Print()
        {
            using (var doc = new PrintDocument())
            using (var dialog = new PrintDialog { Document = doc })
            {
                // The handler captures page and counts it up across PrintPage calls; it restarts
                // at 1 each time Print runs.
                int page = 1;
                doc.PrintPage += (s, e) =>
                {
                    DrawPage(e.Graphics, page);
                    // Example: with PageCount 3, after drawing page 3 page becomes 4, HasMorePages
                    // is false and the job ends.
                    e.HasMorePages = ++page <= PageCount;
                };
                // Nothing prints if the dialog is cancelled; the document and dialog are disposed
                // either way.
                if (dialog.ShowDialog(this) == DialogResult.OK) doc.Print();
            }
        }
    }
}
