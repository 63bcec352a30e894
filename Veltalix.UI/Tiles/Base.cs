/*
 * Defines plug-in tiles that talk to their host through one synchronous event, and the panel of
 * screens that a tile opens. A tile raises LyProc from Ask with a LyProcMessages request and a
 * name, then reads whatever the handler left in the event args' Value. Each tile owns one
 * MainPanel, built in its constructor. Screens are registered through MainPanel.Muds, and each
 * gets a list button whose stored index selects it through MudSelect. Disposing the tile runs
 * Destroy, then disposes every screen control and the panel.
 */
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace Veltalix.UI.Tiles
{
    /// <summary>What a tile asks of its host program.</summary>
    public enum LyProcMessages
    {
        Print,
        GetSetNode,
        Event,
        GetSrvNode,
        ChangeToMain,
        GetRunPath,
        GetConnNode,
        GetPage,
        ChangePage,
        GetClientNode,
    }

    /// <summary>
    /// Carries one request to the host and its answer. Value starts as "", so a request with no
    /// handler, or whose handler sets nothing, reads back as an empty string.
    /// </summary>
    public class LyProcEventArgs : System.EventArgs
    {
        public LyProcEventArgs(LyProcMessages message, string name)
        {
            Message = message;
            Name = name;
            Value = "";
        }

        public LyProcMessages Message { get; private set; }
        public string Name { get; private set; }
        /// <summary>The host's answer.</summary>
        public string Value { get; set; }
    }

    /// <summary>
    /// A plug-in tile: its face on the host's desktop, and the MainPanel of screens that the host
    /// shows when the tile is clicked.
    /// </summary>
    public class Base : Ly.GUI.Tiles
    {
        public delegate void LyProcEventHandler(object sender, LyProcEventArgs e);

        /// <summary>
        /// Raised synchronously by Ask. Handlers answer by setting Value on the shared args, so
        /// with several handlers the last one to set it wins.
        /// </summary>
        public event LyProcEventHandler LyProc;

        private Image _logo;

        public Base()
        {
            // The panel gets this tile as its owner, so its back button can ask the host to change
            // page through this tile's LyProc.
            MainPanel = new MainPanel(this);
        }

        public MainPanel MainPanel { get; private set; }

        public Image Logo
        {
            get { return _logo; }
            // Refresh repaints at once, so a new logo shows without waiting for another paint.
            set { _logo = value; Refresh(); }
        }

        /// <summary>
        /// Empty hooks for subclasses. Dispose calls Destroy before any screen control is disposed,
        /// so Destroy can still reach the screens.
        /// </summary>
        public virtual void Init() { }

        public virtual void Destroy() { }

        /// <summary>Ends the tile with its host's TilesPanel: Destroy, then every screen, shown or not.</summary>
        public override void Dispose()
        {
            base.Dispose();
            Destroy();
            // Screens not currently shown sit outside the panel's control tree, because MudSelect
            // clears the body before adding the chosen one, so each Mud's control is disposed here
            // explicitly.
            foreach (MainPanel.Mud m in MainPanel.Muds) m.Control.Dispose();
            MainPanel.Dispose();
        }

        /// <summary>
        /// Subclasses override this to recolour the tile; it is read on every paint.
        /// </summary>
        protected virtual Color getTilesBackgroundColor()
        {
            return Color.SteelBlue;
        }

        /// <summary>Asks the host; "" when nobody answers.</summary>
        protected internal string Ask(LyProcMessages message, string name)
        {
            var e = new LyProcEventArgs(message, name);
            // The handlers run before the return below, so their answer is already in e.Value.
            if (LyProc != null) LyProc(this, e);
            return e.Value;
        }

        /// <summary>A value of the host's Connection settings, such as "String".</summary>
        protected string getConnectionVariable(string name)
        {
            return Ask(LyProcMessages.GetConnNode, name);
        }

        /// <summary>A folder of the host ("Local", "Download").</summary>
        protected string getDirectory(string name)
        {
            return Ask(LyProcMessages.GetRunPath, name);
        }

        protected override void OnPaintBackground(Graphics g)
        {
            using (var b = new SolidBrush(getTilesBackgroundColor())) g.FillRectangle(b, 0, 0, Width, Height);
            if (_logo != null)
            {
                // The logo side is the smaller tile dimension less 24, capped at 64. A 128x128
                // tile gives 64, drawn at (32, 24); a 59x59 tile gives 35, drawn at (12, 4). The
                // 16 taken from the height keeps the logo above the caption, and a tile 24 pixels
                // or less across gets no logo.
                int size = System.Math.Min(System.Math.Min(Width, Height) - 24, 64);
                if (size > 0) g.DrawImage(_logo, (Width - size) / 2, (Height - 16 - size) / 2, size, size);
            }
            // The caption is drawn in white, 6 pixels in from the left and 18 pixels above the
            // bottom edge.
            using (var f = new Font("宋体", 9)) g.DrawString(Text, f, Brushes.White, 6, Height - 18);
        }
    }

    /// <summary>The screens ("Muds") of a tile: a list to switch between them and the chosen one.</summary>
    public class MainPanel : UserControl
    {
        /// <summary>
        /// One screen: Image becomes its list button icon, Caption its button text, and Control is
        /// what MudSelect docks into the body.
        /// </summary>
        public class Mud
        {
            public string Key;
            public string Caption;
            public Image Image;
            public Control Control;
        }

        public class MudCollection : Collection<Mud>
        {
            private readonly MainPanel _owner;

            internal MudCollection(MainPanel owner) { _owner = owner; }

            /// <summary>
            /// Only this overload creates a list button. A Mud added through the inherited Add(Mud)
            /// or Insert gets none, while MudSelect's highlighting expects one button per screen at
            /// the screen's index.
            /// </summary>
            public void Add(string key, string caption, Image image, Control control)
            {
                var mud = new Mud { Key = key, Caption = caption, Image = image, Control = control };
                Add(mud);
                // Count - 1 is the new Mud's index, which becomes its button's Tag.
                _owner.AddButton(mud, Count - 1);
            }
        }

        private readonly Base _tile;
        private readonly FlowLayoutPanel _list = new FlowLayoutPanel();
        private readonly System.Windows.Forms.Panel _body = new System.Windows.Forms.Panel();

        public MainPanel(Base tile)
        {
            _tile = tile;
            Size = new Size(1148, 713); // the host's panel, before screens are docked and anchored in it
            Muds = new MudCollection(this);
            _body.Dock = DockStyle.Fill;
            _list.Dock = DockStyle.Left;
            _list.Width = 110;
            _list.FlowDirection = FlowDirection.TopDown;
            _list.BackColor = Color.WhiteSmoke;
            // _body is added first so it is docked last and fills only the space the left-docked
            // list leaves.
            Controls.Add(_body);
            Controls.Add(_list);
            var back = new Button { Text = "返回桌面", Width = 100, Height = 30 };
            // The host's answer to ChangePage is ignored.
            back.Click += (s, e) => _tile.Ask(LyProcMessages.ChangePage, "");
            _list.Controls.Add(back);
        }

        public MudCollection Muds { get; private set; }

        private void AddButton(Mud mud, int index)
        {
            // A 32x32 copy of the image gives the icon a fixed size whatever the size of the
            // source image.
            var b = new Button
            {
                Text = mud.Caption, Image = mud.Image == null ? null : new Bitmap(mud.Image, 32, 32),
                TextImageRelation = TextImageRelation.ImageAboveText, Width = 100, Height = 64, Tag = index,
            };
            // Tag holds the index set at creation, so the handler looks up the screen by position.
            b.Click += (s, e) => MudSelect((int)((Button)s).Tag);
            _list.Controls.Add(b);
            // Moves the button to position index, ahead of the back button. After the constructor
            // the list is [back]; screen 0 makes it [b0, back], then screen 1 makes it [b0, b1,
            // back]. Button i therefore matches screen i, and back stays last.
            _list.Controls.SetChildIndex(b, index);
        }

        /// <summary>Shows the screen at that index.</summary>
        public void MudSelect(int index)
        {
            // An index outside 0..Count-1 throws from the collection indexer before the body is
            // touched.
            Control c = Muds[index].Control;
            // Clear removes the previous screen without disposing it, so switching back reuses the
            // same control.
            _body.Controls.Clear();
            c.Dock = DockStyle.Fill;
            _body.Controls.Add(c);
            c.Visible = true;
            // Only the first Muds.Count list entries are screen buttons; the back button after
            // them keeps its colour.
            for (int i = 0; i < Muds.Count; i++)
                _list.Controls[i].BackColor = i == index ? Color.LightSkyBlue : SystemColors.Control;
        }
    }
}
