/*
 * Exercises the host program's entry points. It covers the licence request over TCP, the login and
 * password forms, and FrmMain's settings lookup. It also covers loading tiles, including a plug-in
 * listed in Plugs.json, the layout of their screens as the window is resized, and their disposal.
 * LoadedMain copies what FrmMain_Load would set up into Pub and FrmMain's private fields, so tests
 * can reach FrmMain's private handlers by reflection. The last test runs a compiled child program
 * to see the real window close end the process.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using ixvodex;
using Veltalix.IO;
using Veltalix.UI.Tiles;
using Xunit;

public class HostTests
{
    /// <summary>
    /// Asks the OS for an unused loopback port by binding port 0, then releases it for the test to
    /// use.
    /// </summary>
    static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        // The port is known only after Start, when the listener is bound.
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    [Fact]
    public void GetServerRequestGetsTheStandInsRefusalAndFalseWithoutAServer()
    {
        int port = FreePort();
        var request = new Json();
        request.Items["TransNumber"].Value = "9";
        var response = new Json();
        // With nothing listening on the port, the request returns false instead of throwing.
        Assert.False(Pub.GetServerRequest("127.0.0.1", port, request, response));
        // LicenceServer.Program.Start answers on the same address and port.
        var server = LicenceServer.Program.Start("127.0.0.1", port, null);
        try
        {
            // Status "0" is the answer expected from this server, refusing the request.
            Assert.True(Pub.GetServerRequest("127.0.0.1", port, request, response));
            Assert.Equal("0", response.Items["Status"].Value);
        }
        finally
        {
            // In finally, so the port is released even when an assertion fails.
            server.Stop();
        }
    }

    /// <summary>
    /// Finds a control by name anywhere in the form's tree; it throws if the name is absent.
    /// </summary>
    static T Field<T>(Form f, string name) where T : Control
    {
        // The true argument also searches nested containers.
        return (T)f.Controls.Find(name, true)[0];
    }

    /// <summary>
    /// The fresh database ships an admin user whose password is admin.
    /// </summary>
    [Fact]
    public void LoginAcceptsTheShippedAdminAndRefusesAWrongPassword()
    {
        Pub.Strings.ConnectionString = TestDatabase.NewDatabase();
        var login = new FrmLogin();
        login.Init();
        Field<TextBox>(login, "txtUserName").Text = "admin";
        Field<TextBox>(login, "txtPassword").Text = "wrong";
        // OnClick is raised by reflection, which runs the button's handler without showing the
        // form.
        UITests.Raise(Field<Button>(login, "btnOK"), "OnClick", EventArgs.Empty);
        Assert.NotEqual(DialogResult.OK, login.DialogResult);
        // A wrong password leaves the form open with a non-empty message.
        Assert.NotEqual("", Field<Label>(login, "labMessage").Text);
        Field<TextBox>(login, "txtPassword").Text = "admin";
        UITests.Raise(Field<Button>(login, "btnOK"), "OnClick", EventArgs.Empty);
        Assert.Equal(DialogResult.OK, login.DialogResult);
        Assert.Equal("admin", login.UserName);
    }

    /// <summary>
    /// FrmPwd needs the old password and two equal new ones. The new ones differ only in case here,
    /// and that is refused.
    /// </summary>
    [Fact]
    public void FrmPwdChangesThePasswordOnlyWithTheOldOneAndTwoEqualNewOnes()
    {
        Pub.Strings.ConnectionString = TestDatabase.NewDatabase();
        var pwd = new FrmPwd();
        pwd.Init("admin");
        Field<TextBox>(pwd, "txtOld").Text = "admin";
        Field<TextBox>(pwd, "txtNew").Text = "s3cret";
        // Differs from txtNew by case alone, so the comparison is case-sensitive.
        Field<TextBox>(pwd, "txtNew2").Text = "s3creT";
        UITests.Raise(Field<Button>(pwd, "btnOK"), "OnClick", EventArgs.Empty);
        Assert.NotEqual(DialogResult.OK, pwd.DialogResult);
        Field<TextBox>(pwd, "txtNew2").Text = "s3cret";
        UITests.Raise(Field<Button>(pwd, "btnOK"), "OnClick", EventArgs.Empty);
        Assert.Equal(DialogResult.OK, pwd.DialogResult);
        // The new password is read back from the Admin table.
        using (var admin = new Veltalix.Data.Tables.Admin.ExecutionExp(Pub.Strings.ConnectionString))
        {
            admin.GetDataByUserName("admin");
            Assert.Equal("s3cret", admin.Structure.Password);
        }
    }

    /// <summary>A FrmMain whose settings are loaded, as FrmMain_Load leaves it (behind the activation check).</summary>
    static FrmMain LoadedMain(string folder)
    {
        // LocalPath is the base of the paths tiles_LyProc returns.
        Pub.Strings.LocalPath = folder;
        // Both settings files are read from the copied host folder.
        Pub.Jsons.System = new JsonFileWithEncryption(folder + "System.json");
        Pub.Jsons.Plug = new JsonFileWithEncryption(folder + "Plugs/Plugs.json");
        // The connection string in the System settings points at a fresh database.
        Pub.Jsons.System.Objects["Connection"].Items["String"].Value = TestDatabase.NewDatabase();
        var main = new FrmMain();
        // debug and gTiles are private fields that the skipped load would create; tiles_LyProc and
        // TilesLoad use them.
        Set(main, "debug", new ly_Debug(new TextBox()));
        Set(main, "gTiles", new ixvodex.GUI.TilesPanel());
        return main;
    }

    /// <summary>
    /// Writes a private instance field; it throws if the name is absent.
    /// </summary>
    static void Set(object o, string field, object value)
    {
        o.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(o, value);
    }

    /// <summary>
    /// Invokes a private instance method and returns its result.
    /// </summary>
    static object Call(object o, string method, params object[] args)
    {
        return o.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);
    }

    /// <summary>
    /// Each LyProcEventArgs names a message and a key, and tiles_LyProc writes its answer into
    /// Value.
    /// </summary>
    [Fact]
    public void TilesLyProcAnswersFromTheSettings()
    {
        string folder = TestDatabase.HostFolder();
        var main = LoadedMain(folder);
        // "Access" selects the connection node, "Download" the run path and "Edition" the client
        // node.
        var conn = new LyProcEventArgs(LyProcMessages.GetConnNode, "Access");
        var dir = new LyProcEventArgs(LyProcMessages.GetRunPath, "Download");
        var client = new LyProcEventArgs(LyProcMessages.GetClientNode, "Edition");
        foreach (var e in new[] { conn, dir, client }) Call(main, "tiles_LyProc", main, e);
        // Keys map to the Jet connection for Data\Shop.db, the Downloads folder, and the value
        // "Key1" found in the shipped settings.
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + folder + @"Data\Shop.db", conn.Value);
        Assert.Equal(folder + @"Downloads\", dir.Value);
        Assert.Equal("Key1", client.Value);
    }

    /// <summary>
    /// A plug-in tile from this test assembly; Init stores the connection string the host hands it
    /// for "Access".
    /// </summary>
    public class TestTile : Base
    {
        public string Conn;
        public override void Init() { Conn = getConnectionVariable("Access"); }
    }

    /// <summary>
    /// The test adds a Test entry to the copy's Plugs.json, pointing at TestTile by assembly path
    /// and type name. After TilesLoad, that tile must follow the five built-in ones and take its
    /// title, size and connection from the entry and the host.
    /// </summary>
    [Fact]
    public void TilesLoadLoadsATileListedInPlugsJson()
    {
        string folder = TestDatabase.HostFolder();
        var plugs = new JsonFileWithEncryption(folder + "Plugs/Plugs.json");
        var entry = plugs.Objects["Plugs"].Objects["Test"];
        // Path names the file the type is loaded from, and Mud names the type.
        entry.Items["Path"].Value = typeof(TestTile).Assembly.Location;
        entry.Items["Mud"].Value = typeof(TestTile).FullName;
        entry.Items["Tiles"].Value = "Big";
        entry.Items["Title"].Value = "测试磁贴";
        // The file is saved before LoadedMain reads Plugs.json.
        plugs.SaveToFile();
        var main = LoadedMain(folder);
        Call(main, "TilesLoad");
        var tiles = (ixvodex.GUI.TilesPanel)main.GetType().GetField("gTiles", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
        // Built-in tiles come first in a fixed order, and plug-in tiles after them.
        Assert.Equal(new[] { "Ticket", "Purchase", "Accounts", "Dealer", "Client", "Test" }, tiles.Children.Select(c => c.Name));
        // Index 2 is the built-in Accounts tile, made from that exact type.
        Assert.Equal("Veltalix.UI.Tiles.Accounts.Main", tiles.Children[2].GetType().FullName);
        var tile = (Base)tiles.Children[5];
        Assert.Equal("测试磁贴", tile.Text);
        Assert.Equal(Ly.GUI.Tiles.TilesTypes.Big, tile.TilesType);
        // The tile's Conn came through getConnectionVariable, so the host answered its "Access"
        // request.
        Assert.StartsWith("Provider=Microsoft.Jet.OLEDB.4.0", (string)tile.GetType().GetField("Conn").GetValue(tile));
    }

    /// <summary>
    /// Opens every screen of every tile in a shown window at two sizes. Each screen must be as tall
    /// as the window's client area, and each Table on it must fit inside it.
    /// </summary>
    [Fact]
    public void EveryTilesScreenHoldsItsGridsInsideItAsTheHostShowsItAndAfterAResize()
    {
        var main = LoadedMain(TestDatabase.HostFolder());
        Pub.Jsons.Session.Object.Items["Login"].Value = "admin";
        // Set before Show so the first layout happens at the larger size.
        main.ClientSize = new System.Drawing.Size(1148, 713);
        // The real window shown, its message loop run as the host's is; LoadedMain stands in for its Load.
        main.Load -= (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), main, "FrmMain_Load");
        // Show and DoEvents let the real window create its handles and lay itself out.
        main.Show();
        Application.DoEvents();
        // Loads the tiles only after the FrmMain_Load handler has been unhooked and the window
        // shown.
        Call(main, "TilesLoad");
        var tiles = (ixvodex.GUI.TilesPanel)main.GetType().GetField("gTiles", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
        foreach (Base tile in tiles.Children)
        {
            // Clicking a tile shows its panel, which holds one or more screens in Muds.
            Call(main, "bTiles_Click", tile, null);
            Application.DoEvents();
            for (int i = 0; i < tile.MainPanel.Muds.Count; i++)
            {
                // Brings screen i to the front before it is measured.
                tile.MainPanel.MudSelect(i);
                foreach (var size in new[] { new System.Drawing.Size(1148, 713), new System.Drawing.Size(984, 611) })
                {
                    // Changing ClientSize relayouts at once, so the checks below see the new size.
                    main.ClientSize = size;
                    Control screen = tile.MainPanel.Muds[i].Control;
                    // The screen fills the window's client height at both sizes.
                    Assert.Equal(size.Height, screen.Height);
                    // Every Table inside the screen must lie within its client rectangle; the
                    // message names the tile, screen index and both sizes.
                    foreach (Control grid in screen.Controls.OfType<Veltalix.UI.Table.Table>())
                        Assert.True(screen.ClientRectangle.Contains(grid.Bounds), tile.Name + " " + i + ": " + grid.Bounds + " in " + screen.Size);
                }
            }
        }
    }

    /// <summary>
    /// Disposing the tiles panel disposes every screen, including those never shown.
    /// </summary>
    [Fact]
    public void DisposingTheTilesPanelAsFormClosingDoesDisposesEveryScreenShownOrNot()
    {
        // Left to Mono's finalizers, a list screen's ToolStripTextBox throws from GDI+ as the process ends.
        var main = LoadedMain(TestDatabase.HostFolder());
        // Screens are created when tiles load, whether or not they are shown.
        Call(main, "TilesLoad");
        var tiles = (ixvodex.GUI.TilesPanel)main.GetType().GetField("gTiles", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
        var screens = tiles.Children.Cast<Base>().SelectMany(t => t.MainPanel.Muds).Select(m => m.Control).ToList();
        // The built-in tiles hold ten screens in all.
        Assert.Equal(10, screens.Count);
        // FrmMain's closing disposes the panel this way, so each screen goes with it.
        tiles.Dispose();
        Assert.All(screens, c => Assert.True(c.IsDisposed));
    }

    /// <summary>
    /// A child process has to run the real window, since closing it ends the process. The test
    /// passes only when the child exits with 0 and prints no "Exception".
    /// </summary>
    [Fact]
    public async System.Threading.Tasks.Task ClosingTheMainWindowWithTilesLoadedEndsTheProgramWithZeroAndNoException()
    {
        // FrmMain_FormClosing ends the process, so a child program in a copy of the host's folder runs the real
        // FrmMain: behind its activation check (its timer stopped) it loads the tiles, then the window is closed.
        string folder = TestDatabase.HostFolder();
        // The child stops timer1 once shown, points the connection at a fresh database passed as
        // the first argument, and loads the tiles before closing. If Application.Run ever returns,
        // Exit(2) sets a code the test refuses.
        const string source = @"
using System.Reflection; using System.Windows.Forms; using ixvodex;
static class CloseMain { [System.STAThread] static void Main(string[] a) {
  var f = new FrmMain(); var flags = BindingFlags.Instance | BindingFlags.NonPublic;
  f.Shown += (s, e) => {
    ((Timer)typeof(FrmMain).GetField(""timer1"", flags).GetValue(f)).Stop();
    Pub.Jsons.System.Objects[""Connection""].Items[""String""].Value = a[0];
    typeof(FrmMain).GetMethod(""TilesLoad"", flags).Invoke(f, null);
    f.Close(); };
  Application.Run(f); System.Environment.Exit(2); } }";
        // References the host executable and Veltalix.IO from the copied folder; the compiled exe
        // lands there too, so its references resolve.
        var options = new System.CodeDom.Compiler.CompilerParameters(
            new[] { "System.dll", "System.Windows.Forms.dll", folder + "ixvodex.exe", folder + "Veltalix.IO.dll" }, folder + "CloseMain.exe")
        { GenerateExecutable = true };
        // CSharpCodeProvider compiles the source; errors are checked before anything runs.
        var built = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options, source);
        Assert.False(built.Errors.HasErrors);
        // Runs under mono from the copied folder with the connection string in quotes, and
        // captures both output streams.
        var start = new ProcessStartInfo("mono", "CloseMain.exe \"" + TestDatabase.NewDatabase() + "\"")
        { WorkingDirectory = folder, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
        using (var child = Process.Start(start))
        {
            // stderr is read asynchronously while stdout is read in full; reading both one after
            // the other could block when the unread pipe fills.
            var error = child.StandardError.ReadToEndAsync();
            string output = child.StandardOutput.ReadToEnd();
            // Waits at most 60 seconds for the child to exit.
            Assert.True(child.WaitForExit(60000));
            // 0 only if closing the window ended the process before Exit(2) ran.
            Assert.Equal(0, child.ExitCode);
            Assert.DoesNotContain("Exception", output + await error);
        }
    }
}
