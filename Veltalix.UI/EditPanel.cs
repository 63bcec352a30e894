/*
 * A caption label, a text box and a gray description label are placed by hand rather than by a
 * layout panel. Changing Caption, Description, EditBoxWidth or AutoEditBoxWidth, or resizing,
 * calls LayoutRow. LayoutRow puts the box just right of the caption's preferred width and the
 * description under the box. Text and ReadOnly forward to the inner box.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Veltalix.UI
{
    /// <summary>A caption and an edit box, with a description line under the box.</summary>
    public class EditPanel : UserControl
    {
        private readonly System.Windows.Forms.Label _caption = new System.Windows.Forms.Label { AutoSize = true };
        private readonly System.Windows.Forms.TextBox _edit = new System.Windows.Forms.TextBox();
        private readonly System.Windows.Forms.Label _description = new System.Windows.Forms.Label { AutoSize = true, ForeColor = Color.Gray };
        private int _editBoxWidth = 100;
        private bool _autoEditBoxWidth;

        public EditPanel()
        {
            Controls.Add(_caption);
            Controls.Add(_edit);
            Controls.Add(_description);
            // The inner box's TextChanged is raised again as this control's own, so handlers on
            // the panel see typing.
            _edit.TextChanged += (s, e) => OnTextChanged(e);
            // The height 21 matches the box height LayoutRow sets, and the description sits at
            // y=22, so the description shows only if the panel is made taller.
            Size = new Size(200, 21);
        }

        public string Caption
        {
            get { return _caption.Text; }
            set { _caption.Text = value; LayoutRow(); }
        }

        public string Description
        {
            get { return _description.Text; }
            set { _description.Text = value; LayoutRow(); }
        }

        /// <summary>The edit box's text; TextChanged is raised as the user types.</summary>
        public override string Text
        {
            get { return _edit.Text; }
            set { _edit.Text = value; }
        }

        public bool ReadOnly
        {
            get { return _edit.ReadOnly; }
            set { _edit.ReadOnly = value; }
        }

        public int EditBoxWidth
        {
            get { return _editBoxWidth; }
            set { _editBoxWidth = value; LayoutRow(); }
        }

        /// <summary>The edit box fills the row after the caption.</summary>
        public bool AutoEditBoxWidth
        {
            get { return _autoEditBoxWidth; }
            set { _autoEditBoxWidth = value; LayoutRow(); }
        }

        protected override void OnResize(System.EventArgs e)
        {
            base.OnResize(e);
            LayoutRow();
        }

        private void LayoutRow()
        {
            _caption.Location = new Point(0, 4);
            int left = _caption.PreferredWidth + 2;
            // Example: a caption with preferred width 48 gives left 50. With AutoEditBoxWidth on a
            // 200-wide panel the box is 150 wide; otherwise it is EditBoxWidth.
            int width = _autoEditBoxWidth ? Width - left : _editBoxWidth;
            // The width never falls below 20, even when the caption is wider than the panel and
            // Width - left is negative.
            _edit.SetBounds(left, 0, System.Math.Max(width, 20), 21);
            _description.Location = new Point(left, 22);
        }
    }
}
