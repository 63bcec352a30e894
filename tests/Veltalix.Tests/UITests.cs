/*
 * Tests WinForms controls, the Ly.GUI manager, tiles and EditPanel without a visible window, by
 * calling protected handlers through reflection. Raise stands in for the window system's paint and
 * mouse messages. OnModal watches Application.OpenForms on a timer so dialogs shown during an
 * action can be handled or closed. The tests check child painting in local coordinates, click
 * routing to the topmost visible child, hover and leave order, tile queries through LyProc, and
 * EditPanel's forwarded TextChanged.
 */
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Veltalix.UI.Tiles;
using Xunit;

public class UITests
{
    /// <summary>Calls a control's protected On... method as the window system would.</summary>
    internal static void Raise(Control c, string method, System.EventArgs e)
    {
        // The lookup matches the exact runtime type of e, so MouseEventArgs finds
        // OnMouseClick(MouseEventArgs). Invoking the base method still dispatches virtually, so
        // overrides in the host run.
        typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(c, new object[] { e });
    }

    /// <summary>Runs an action, handing each modal form it shows to handle once.</summary>
    internal static void OnModal(System.Action action, System.Action<Form> handle)
    {
        var seen = new HashSet<Form>();
        // This is the WinForms timer, which ticks on the message loop. A modal dialog pumps that
        // loop, so handle runs while action is still blocked inside ShowDialog.
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            // seen.Add is false for forms already handled, so each form is handled once. ToList
            // takes a snapshot because handle may close forms and change OpenForms.
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && seen.Add(f)).ToList())
                handle(f);
        };
        timer.Start();
        // The finally block stops the timer even when action throws, so later tests get no stray
        // ticks.
        try { action(); }
        finally { timer.Stop(); }
    }

    /// <summary>Runs an action, closing every message box it shows; returns their captions.</summary>
    internal static List<string> DismissingMessageBoxes(System.Action action)
    {
        var texts = new List<string>();
        OnModal(action, f => { texts.Add(f.Text); f.Close(); });
        return texts;
    }

    internal static object Get(object o, string field)
    {
        var f = o.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic);
        // Returns null when the type declares no such non-public instance field.
        return f == null ? null : f.GetValue(o);
    }

    internal static object Call(object o, string method, params object[] args)
    {
        return o.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);
    }

    static Ly.GUI.Panel NewPanel(Color colour, int x, int y, int w, int h)
    {
        var p = new Ly.GUI.Panel { BackgroundColor = colour };
        // Bounds are relative to the parent panel or the manager.
        p.SetBounds(x, y, w, h);
        return p;
    }

    [Fact]
    public void ManagerPaintsChildrenInLocalCoordinatesAndRoutesClicksToTheTopmost()
    {
        var host = new System.Windows.Forms.Panel { Size = new Size(200, 100) };
        var ui = new Ly.GUI.Manager(host);
        var outer = NewPanel(Color.Red, 10, 10, 100, 60);
        var inner = NewPanel(Color.Blue, 20, 20, 30, 20);
        var hidden = NewPanel(Color.Green, 0, 0, 200, 100);
        hidden.Visible = false;
        ui.Children.Add(outer);
        outer.Children.Add(inner);
        ui.Children.Add(hidden);

        using (var bmp = new Bitmap(200, 100))
        using (var g = Graphics.FromImage(bmp))
        {
            // Inner sits at 20,20 inside outer at 10,10, so it covers host pixels 30..59 by
            // 30..49. Pixel 35,35 is blue and 15,15 is outer only, so it is red. The hidden panel
            // covers everything but must not paint.
            Raise(host, "OnPaint", new PaintEventArgs(g, new Rectangle(0, 0, 200, 100)));
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(35, 35).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(15, 15).ToArgb());
        }

        var clicks = new List<string>();
        outer.Click += (s, e) => clicks.Add("outer " + e.X + "," + e.Y);
        inner.Click += (s, e) => clicks.Add("inner " + e.X + "," + e.Y);
        Raise(host, "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, 35, 35, 0));
        Raise(host, "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, 15, 15, 0));
        Raise(host, "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, 150, 90, 0));
        // The click at 35,35 reaches only inner, at local 35-30 = 5. The click at 15,15 reaches
        // outer at 15-10 = 5. The click at 150,90 lies outside outer and hits only the hidden
        // panel, so it raises nothing.
        Assert.Equal(new[] { "inner 5,5", "outer 5,5" }, clicks);
    }

    [Fact]
    public void HoverAndLeaveFollowTheMouse()
    {
        var host = new System.Windows.Forms.Panel { Size = new Size(200, 100) };
        var ui = new Ly.GUI.Manager(host);
        var a = NewPanel(Color.Red, 0, 0, 50, 50);
        var b = NewPanel(Color.Blue, 60, 0, 50, 50);
        ui.Children.Add(a);
        ui.Children.Add(b);
        var seen = new List<string>();
        a.MouseHover += (s, e) => seen.Add("hover a");
        a.MouseLeave += (s, e) => seen.Add("leave a");
        b.MouseHover += (s, e) => seen.Add("hover b");
        foreach (int x in new[] { 10, 20, 70, 150 })
            Raise(host, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, x, 10, 0));
        // x=10 and x=20 both fall in a, giving a single hover. At x=70 the mouse is in b
        // (60..109), so a leaves and b hovers. At x=150 only b's leave would fire, and no handler
        // records it.
        Assert.Equal(new[] { "hover a", "leave a", "hover b" }, seen);
    }

    class TestTile : Base
    {
        public string Conn, Dir;
        public override void Init()
        {
            Conn = getConnectionVariable("String");
            Dir = getDirectory("Local");
            MainPanel.Muds.Add("A", "one", null, new Label { Text = "first" });
            MainPanel.Muds.Add("B", "two", null, new Label { Text = "second" });
            MainPanel.MudSelect(0);
        }
    }

    [Fact]
    public void ATileAsksTheHostThroughLyProcAndShowsTheChosenMud()
    {
        var tile = new TestTile();
        // The tile's queries come back as Message:Name, which shows what each query sends.
        tile.LyProc += (s, e) => e.Value = e.Message + ":" + e.Name;
        tile.Init();
        Assert.Equal("GetConnNode:String", tile.Conn);
        Assert.Equal("GetRunPath:Local", tile.Dir);
        var second = tile.MainPanel.Muds[1].Control;
        // Only the selected mud's control is attached to a parent. Selecting another detaches the
        // previous one.
        Assert.Null(second.Parent);
        tile.MainPanel.MudSelect(1);
        Assert.NotNull(second.Parent);
        Assert.Null(tile.MainPanel.Muds[0].Control.Parent);
    }

    [Fact]
    public void EditPanelRaisesTextChangedAndKeepsReadOnly()
    {
        var p = new Veltalix.UI.EditPanel { Caption = "支付金额:", ReadOnly = true };
        int changed = 0;
        p.TextChanged += (s, e) => changed++;
        var box = p.Controls.OfType<TextBox>();
        foreach (var b in box) b.Text = "12.5";
        // Setting Text in code works even on a read-only TextBox. Exactly one change is expected
        // from the panel's forwarded event.
        Assert.Equal(1, changed);
        Assert.Equal("12.5", p.Text);
        Assert.True(p.ReadOnly);
    }
}
