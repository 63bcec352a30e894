/*
 * Extends the WinForms text box to paint a hint string, gray by default, over the control while
 * its text is empty. WndProc lets the base class handle each message first. For paint and a few
 * other listed messages it then draws the hint on top, using a Graphics obtained from the window
 * handle, so the hint reappears after the native control redraws itself.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Veltalix.UI
{
    public class TextBox : System.Windows.Forms.TextBox
    {
        private string _emptyTextTip = "";
        private Color _emptyTextTipColor = Color.Gray;

        public const int WM_PAINT = 0xF;
        public string EmptyTextTip
        {
            get
            {
                return _emptyTextTip;
            }
            set
            {
                _emptyTextTip = value;
            }
        }

        public Color EmptyTextTipColor
        {
            get
            {
                return _emptyTextTipColor;
            }
            set
            {
                _emptyTextTipColor = value;
            }
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            // Drawing after base.WndProc matters because the native control repaints on these
            // messages and would otherwise cover the hint.
            if ((m.Msg == WM_PAINT || m.Msg == 0x201 || m.Msg == 0x204 || m.Msg == 0x202) || m.Msg == 0x100)
            {
                WmPaint(ref m);
            }
        }

        private void WmPaint(ref Message m)
        {
            //用来绘制tip提示的Graphics
            Graphics g = Graphics.FromHwnd(this.Handle);
            try
            {
                if ((this.Text.Length == 0) && (!string.IsNullOrEmpty(_emptyTextTip)))
                {

                    TextFormatFlags flag = TextFormatFlags.EndEllipsis |  TextFormatFlags.VerticalCenter;
                    // In right-to-left mode the hint is right-aligned to match where typed text
                    // starts.
                    if (this.RightToLeft == RightToLeft.Yes)
                    {
                        flag |= TextFormatFlags.Right | TextFormatFlags.RightToLeft;
                    }
                    TextRenderer.DrawText(g, _emptyTextTip, this.Font, this.ClientRectangle, _emptyTextTipColor, flag);
                }
            }
            finally
            {
                if (g != null) g.Dispose();
            }
        }
    }
}
