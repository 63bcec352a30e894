/*
 * A drawing tree of Objects is hosted on one WinForms control. On each host Paint, the Manager
 * renders itself to a bitmap. Every Object draws its background, then its Paint handlers, then
 * each visible child's own bitmap at the child's Location, recursively. Changing text, bounds,
 * visibility or children calls Refresh, which climbs Parent links to the Manager and invalidates
 * the host. Clicks and moves are hit-tested down the tree, topmost child first, and raised on the
 * target in its local coordinates.
 */
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Ly.GUI.EventArgs
{
    /// <summary>
    /// The Graphics belongs to a surface made for one Paint raise and is disposed when the handlers
    /// return, so handlers must not keep it.
    /// </summary>
    public class PaintEventArgs : System.EventArgs
    {
        public PaintEventArgs(Graphics graphics) { Graphics = graphics; }

        public Graphics Graphics { get; private set; }
    }

    public class MouseEventArgs : System.EventArgs
    {
        public MouseEventArgs(MouseButtons button, int x, int y) { Button = button; X = x; Y = y; }

        public MouseButtons Button { get; private set; }
        public int X { get; private set; }
        public int Y { get; private set; }
        /// <summary>
        /// Built from X and Y on each get; both are local to the object that raised the event.
        /// </summary>
        public Point Location { get { return new Point(X, Y); } }
    }
}

namespace Ly.GUI
{
    /// <summary>
    /// A drawn object: it paints itself and its children, each in its own local coordinates, onto
    /// the WinForms control of its Manager.
    /// </summary>
    public class Object : System.IDisposable
    {
        public delegate void PaintEventHandler(Object sender, EventArgs.PaintEventArgs e);
        public delegate void MouseEventHandler(Object sender, EventArgs.MouseEventArgs e);

        /// <summary>
        /// Paint handlers draw over the background and under the children, with 0,0 at the object's
        /// top-left.
        /// </summary>
        public event PaintEventHandler Paint;
        public event MouseEventHandler Click;
        public event MouseEventHandler MouseHover;
        public event MouseEventHandler MouseLeave;

        /// <summary>
        /// Holds Location and the size given to SetBounds; subclasses can override Width and
        /// Height, so Rectangle and Render use those instead of this size.
        /// </summary>
        private Rectangle _bounds;
        private bool _visible = true;
        private string _text = "";

        public Object()
        {
            Children = new ObjectCollection(this);
            Name = "";
        }

        public Object Parent { get; internal set; }
        public ObjectCollection Children { get; private set; }
        public string Name { get; set; }
        public Image BackgroundImage { get; set; }

        public virtual string Text
        {
            get { return _text; }
            // A null is stored as an empty string, so Text never returns null.
            set { _text = value ?? ""; Refresh(); }
        }

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; Refresh(); }
        }

        public virtual int Width { get { return _bounds.Width; } }
        public virtual int Height { get { return _bounds.Height; } }

        public Point Location
        {
            get { return _bounds.Location; }
            set { _bounds.Location = value; Refresh(); }
        }

        /// <summary>Where it stands in its parent.</summary>
        public Rectangle Rectangle { get { return new Rectangle(_bounds.Location, new Size(Width, Height)); } }

        public virtual void SetBounds(int x, int y, int width, int height)
        {
            _bounds = new Rectangle(x, y, width, height);
            Refresh();
        }

        /// <summary>Draws it again on its Manager's control.</summary>
        public virtual void Refresh()
        {
            // Refresh only bubbles up. A node without a Parent requests nothing, and only
            // Manager's override actually invalidates the host, so any change redraws the whole
            // tree.
            if (Parent != null) Parent.Refresh();
        }

        /// <summary>Draws what the object itself shows, under its Paint handlers and children.</summary>
        protected virtual void OnPaintBackground(Graphics g)
        {
            if (BackgroundImage != null) g.DrawImage(BackgroundImage, 0, 0, Width, Height);
        }

        /// <summary>Called when a child is added or removed.</summary>
        protected virtual void OnChildrenChanged() { }

        internal void ChildrenChanged() { OnChildrenChanged(); Refresh(); }

        internal Bitmap Render()
        {
            // A zero size is raised to 1 because a Bitmap cannot have a zero dimension; the caller
            // owns the returned bitmap and disposes it.
            var bmp = new Bitmap(System.Math.Max(Width, 1), System.Math.Max(Height, 1));
            using (Graphics g = Graphics.FromImage(bmp)) OnPaintBackground(g);
            // Each layer opens its own Graphics on the same bitmap, so the order is background,
            // then handlers, then children.
            if (Paint != null)
                using (Graphics g = Graphics.FromImage(bmp)) Paint(this, new EventArgs.PaintEventArgs(g));
            // Visible children are copied to a list before drawing, and each child bitmap is
            // disposed once drawn. Example: a child at (10,5) is drawn with its top-left at (10,5)
            // of this bitmap.
            using (Graphics g = Graphics.FromImage(bmp))
                foreach (Object child in Children.Where(c => c.Visible).ToList())
                    using (Bitmap b = child.Render()) g.DrawImageUnscaled(b, child.Location);
            return bmp;
        }

        /// <summary>The topmost visible object under a point given in local coordinates.</summary>
        internal Object HitTest(Point p, out Point local)
        {
            // Scans from last to first because later children are drawn on top. Example: point
            // (15,8) over a child at (10,5) is passed to it as (5,3). If no child contains the
            // point, this object is the hit and local is the point unchanged.
            for (int i = Children.Count - 1; i >= 0; i--)
            {
                Object c = Children[i];
                if (c.Visible && c.Rectangle.Contains(p))
                    return c.HitTest(new Point(p.X - c.Location.X, p.Y - c.Location.Y), out local);
            }
            local = p;
            return this;
        }

        internal void RaiseClick(EventArgs.MouseEventArgs e) { if (Click != null) Click(this, e); }
        internal void RaiseMouseHover(EventArgs.MouseEventArgs e) { if (MouseHover != null) MouseHover(this, e); }
        internal void RaiseMouseLeave(EventArgs.MouseEventArgs e) { if (MouseLeave != null) MouseLeave(this, e); }

        /// <summary>
        /// Children are disposed depth first from a copy of the list, then the list is emptied.
        /// </summary>
        public virtual void Dispose()
        {
            foreach (Object c in Children.ToList()) c.Dispose();
            Children.Clear();
        }
    }

    public class ObjectCollection : Collection<Object>
    {
        private readonly Object _owner;

        internal ObjectCollection(Object owner) { _owner = owner; }

        protected override void InsertItem(int index, Object item)
        {
            // Parent is set before the item is stored; ChildrenChanged then runs the owner's hook
            // and requests a redraw.
            item.Parent = _owner;
            base.InsertItem(index, item);
            _owner.ChildrenChanged();
        }

        protected override void RemoveItem(int index)
        {
            // Parent is cleared before removal, so later Refresh calls from the removed object no
            // longer reach this tree.
            this[index].Parent = null;
            base.RemoveItem(index);
            _owner.ChildrenChanged();
        }
    }

    /// <summary>The root: draws the tree on a WinForms control and routes its mouse to the objects.</summary>
    public class Manager : Object
    {
        private readonly Control _host;
        private Object _hover;

        public Manager(Control host)
        {
            _host = host;
            // The whole tree is rendered into a new bitmap on every host Paint; the bitmap is
            // disposed after it is copied.
            host.Paint += (s, e) => { using (Bitmap b = Render()) e.Graphics.DrawImageUnscaled(b, 0, 0); };
            host.Resize += (s, e) => Refresh();
            host.MouseClick += (s, e) =>
            {
                Point local;
                Object target = HitTest(e.Location, out local);
                // A click that hits no child raises nothing, because the Manager never raises
                // Click on itself.
                if (target != this) target.RaiseClick(new EventArgs.MouseEventArgs(e.Button, local.X, local.Y));
            };
            host.MouseMove += (s, e) => Hover(e.Location, e.Button);
            // Leaving the host is treated as a move to (-1,-1), outside the client area. Unless a
            // child sits at negative coordinates, the hit is the Manager and the hovered object
            // gets MouseLeave.
            host.MouseLeave += (s, e) => Hover(new Point(-1, -1), MouseButtons.None);
        }

        /// <summary>
        /// The size always comes from the host's client area, so a size passed to SetBounds is not
        /// used by Rectangle or Render.
        /// </summary>
        public override int Width { get { return _host.ClientSize.Width; } }
        public override int Height { get { return _host.ClientSize.Height; } }

        /// <summary>
        /// Only invalidates; the render happens on the host's next Paint.
        /// </summary>
        public override void Refresh() { _host.Invalidate(); }

        private void Hover(Point p, MouseButtons button)
        {
            Point local;
            Object target = HitTest(p, out local);
            // The Manager is never a hover target; null means nothing is hovered.
            if (target == this) target = null;
            if (target == _hover) return;
            // MouseLeave carries the coordinates local to the new target, not to the object being
            // left.
            if (_hover != null) _hover.RaiseMouseLeave(new EventArgs.MouseEventArgs(button, local.X, local.Y));
            _hover = target;
            if (target != null) target.RaiseMouseHover(new EventArgs.MouseEventArgs(button, local.X, local.Y));
        }
    }

    public class Panel : Object
    {
        public Color BackgroundColor { get; set; }

        protected override void OnPaintBackground(Graphics g)
        {
            // Fills the whole object, then the base draws any BackgroundImage over it.
            using (var b = new SolidBrush(BackgroundColor)) g.FillRectangle(b, 0, 0, Width, Height);
            base.OnPaintBackground(g);
        }
    }

    public class Label : Object
    {
        public class Paddings
        {
            public int Left;
            public int Top;
        }

        /// <summary>
        /// One font is shared by all labels and is used both to measure and to draw, so the size
        /// matches what is drawn.
        /// </summary>
        private static readonly Font LabelFont = new Font("宋体", 9);

        public Label()
        {
            AutoSize = true;
            ForeColor = Color.Black;
            BackgroundColor = Color.Transparent;
            Padding = new Paddings();
        }

        public bool AutoSize { get; set; }
        public Color ForeColor { get; set; }
        public Color BackgroundColor { get; set; }
        public Paddings Padding { get; private set; }

        /// <summary>An AutoSize label is as large as its text.</summary>
        public override int Width { get { return AutoSize ? Padding.Left + TextSize().Width : base.Width; } }
        /// <summary>
        /// With AutoSize the size is padding plus the measured text, with padding only on the left
        /// and top. Example: text measuring 40x12 with Padding.Left 4 gives Width 44.
        /// </summary>
        public override int Height { get { return AutoSize ? Padding.Top + TextSize().Height : base.Height; } }

        private Size TextSize()
        {
            // Measures again on every call, so each read of Width or Height measures the text.
            return TextRenderer.MeasureText(Text, LabelFont);
        }

        protected override void OnPaintBackground(Graphics g)
        {
            // Label does not call the base, so a BackgroundImage set on a label is not drawn.
            using (var b = new SolidBrush(BackgroundColor)) g.FillRectangle(b, 0, 0, Width, Height);
            using (var b = new SolidBrush(ForeColor)) g.DrawString(Text, LabelFont, b, Padding.Left, Padding.Top);
        }
    }

    /// <summary>A tile on the desktop; its type says how many cells it takes.</summary>
    public class Tiles : Object
    {
        public enum TilesTypes { Normal, Big, Small, Huge }

        public TilesTypes TilesType { get; set; }
    }
}
