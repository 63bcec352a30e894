/*
 * Appends text to a WinForms text box in light green, and only while Worked is true; the
 * three-argument setDebug puts an HH:mm:ss time before the text and ends the line when asked.
 */
using System;
using System.Windows.Forms;

namespace ixvodex
{
    /// <summary>
    /// 调试输出：写入调试文本框，可从网络线程调用
    /// </summary>
    public class ly_Debug
    {
        private readonly TextBox _box;

        public ly_Debug(TextBox box)
        {
            _box = box;
            _box.ForeColor = System.Drawing.Color.LightGreen;
        }

        /// <summary>是否输出</summary>
        public bool Worked { get; set; }

        /// <summary>输出一行</summary>
        public void setDebug(string text)
        {
            setDebug(text, true, true);
        }

        /// <summary>输出文本；newLine在前面加时间开始新行，endLine结束该行</summary>
        public void setDebug(string text, bool newLine, bool endLine)
        {
            if (!Worked) return;
            string s = (newLine ? DateTime.Now.ToString("HH:mm:ss ") : "") + text + (endLine ? Environment.NewLine : "");
            // Calls from another thread are queued to the box's UI thread by BeginInvoke and
            // return before the text shows.
            if (_box.InvokeRequired && _box.IsHandleCreated)
                _box.BeginInvoke(new Action(() => _box.AppendText(s)));
            else
                _box.AppendText(s);
        }
    }
}
