using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;
using Embedded.Tests.PLCSketchProject;
using Xunit;

namespace Embedded.Tests.PLCSketchStart
{
    // The once-a-day update check asks the address the code names through the machine's proxy
    // setting, here a server on loopback; Settings.xml says the last check is a day old. Both are
    // set before the main window starts. The server answers when a test lets it.
    public sealed class UpdateServer : IDisposable
    {
        readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        public readonly ManualResetEvent Release = new ManualResetEvent(false);
        public string Request;

        public UpdateServer()
        {
            Directory.CreateDirectory(App.GetDocumentsConfigPath());   // a fresh install has none yet
            ModuloSketchAppSettings.Save(App.GetDocumentsConfigPath() + "\\Settings.xml", new ModuloSketchAppSettings { LastUpdateCheck = DateTime.Now.AddDays(-2) });
            listener.Start();
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port);
            new Thread(() =>
            {
                using (TcpClient c = listener.AcceptTcpClient())
                {
                    NetworkStream s = c.GetStream();
                    Request = new StreamReader(s).ReadLine();
                    Release.WaitOne();
                    byte[] body = Encoding.UTF8.GetBytes("<?xml version=\"1.0\"?><UpdateConfig><Download>http://localhost/setup.exe</Download><LastVersion>2000000000</LastVersion><Features>Nuove funzioni</Features><VersionDescription>Versione nuova</VersionDescription></UpdateConfig>");
                    byte[] head = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK\r\nContent-Type: text/xml\r\nContent-Length: " + body.Length + "\r\n\r\n");
                    s.Write(head, 0, head.Length);
                    s.Write(body, 0, body.Length);
                }
            }) { IsBackground = true }.Start();
        }

        public void Dispose() { listener.Stop(); }
    }

    // The program's start and its main window's own jobs, as a user picks them from its menus.
    [Collection("Sketch")]
    public class StartTests : IClassFixture<UpdateServer>
    {
        readonly UpdateServer server;
        static int count;
        public StartTests(UpdateServer server) { this.server = server; }

        static string NewProject()
        {
            string name = "Avvio" + ++count;
            Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = name; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
            Sketch.Click("m_mnuNewProject_Click");
            return Path.Combine(Sketch.Root, name, name + ".prj");
        }

        static string[] Menus() { return Sketch.Form.Menu.MenuItems.Cast<MenuItem>().Where(m => m.Visible).Select(m => m.Text).ToArray(); }

        static bool ExplorerShown { get { return Sketch.Field<Panel>(Sketch.Form, "panLeft").Visible; } }

        // Lets the window's messages run (a download's result, a dialog) until the job's condition holds.
        static void Until(Func<bool> done)
        {
            for (int i = 0; i < 300 && !done(); i++) { Application.DoEvents(); Thread.Sleep(50); }
        }

        // App.Main reaches the main window; without a project (the runner's argument is no project
        // file) it offers File, Tools and Help and hides the explorer; File lists no empty recent project.
        [Fact]
        public void MainWindowComesUp()
        {
            string[] menus = Sketch.Run(() => { Sketch.Click("m_mnuCloseProject_Click"); return Menus(); });
            Assert.Equal(new[] { "File", "Tools", "Help" }, menus);
            Assert.DoesNotContain("", Sketch.Run(() => Sketch.Form.Menu.MenuItems[0].MenuItems.Cast<MenuItem>().Where(m => m.Visible).Select(m => m.Text).ToArray()));
            Assert.True(Sketch.Run(() => Sketch.Form.Visible && Sketch.Form.IsMdiContainer && !ExplorerShown));
        }

        // A saved and closed project opens from File > Open, and again from the recent projects.
        [Fact]
        public void OpenFromFileMenuAndRecentProjects()
        {
            string prj = null;
            string[] seen = Sketch.Run(() =>
            {
                prj = NewProject();
                Sketch.Click("m_mnuSaveProject_Click");
                Sketch.Click("m_mnuCloseProject_Click");
                bool closed = Sketch.Form.Project == null && !ExplorerShown;
                App.LastOpenPath = Sketch.Root;   // the dialog's folder: else the machine's last one (Config.cfg, Mono's mwf_config)
                Sketch.Answer(f => Sketch.Open(f, prj));
                Sketch.Click("m_mnuOpenProject_Click");
                string opened = Sketch.Form.Project.FileName;
                Sketch.Click("m_mnuCloseProject_Click");
                Sketch.Field<MenuItem>(Sketch.Form, "m_mnuLastProject1").PerformClick();
                return new[] { closed.ToString(), opened.Replace('\\', '/'), Sketch.Form.Project.FileName.Replace('\\', '/'), ExplorerShown.ToString(), string.Join(",", Menus()) };
            });
            Assert.Equal(new[] { "True", prj, prj, "True", "File,Debug,Supervision,Tools,Help,Window" }, seen);
        }

        // Save as copies the project's folder into a new one named after the file and opens the
        // copy; each save first zips the project into its Backup folder.
        [Fact]
        public void SaveAsCopiesTheFolderAndSaveMakesABackup()
        {
            string prj = null, copy = Path.Combine(Sketch.Root, "Copia" + count, "Copia" + count + ".prj");
            string opened = Sketch.Run(() =>
            {
                prj = NewProject();
                Sketch.Click("m_mnuSaveProject_Click");
                Sketch.Answer(f => Sketch.Open(f, Path.Combine(Sketch.Root, Path.GetFileName(copy))));
                Sketch.Click("m_mnuSaveAsProject_Click");
                return Sketch.Form.Project.FileName;
            });
            Assert.Equal(copy, opened.Replace('\\', '/'));
            Assert.True(Directory.Exists(Path.Combine(Path.GetDirectoryName(copy), "Supervision")));
            string zip = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(prj), "Backup"), "*.zip").OrderBy(File.GetLastWriteTimeUtc).Last();
            Assert.Contains(Path.GetFileName(prj), File.ReadAllText(zip, Encoding.GetEncoding(28591)));
        }

        // The explorer shows the project's PLCs with their programs, the HMIs, the operator panels
        // and the supervision.
        [Fact]
        public void ExplorerShowsTheProject()
        {
            string[] kinds = Sketch.Run(() =>
            {
                NewProject();
                Sketch.Select(n => n.Parent == null);
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                return Sketch.All(Sketch.Explorer.Nodes).Select(n => n.GetType().Name).Distinct().ToArray();
            });
            Assert.Empty(new[] { "ProjectNode", "PLCNode", "ProgramsNode", "HMIsNode", "PanelsNode", "SynopticsNode" }.Except(kinds));
        }

        // Window > Tile and Cascade arrange the open windows (two trend windows here, their file
        // dialogs cancelled).
        [Fact]
        public void WindowsTileAndCascade()
        {
            string layout = Sketch.Run(() =>
            {
                NewProject();
                for (int i = 0; i < 2; i++) { Sketch.Answer(f => Sketch.Press(f, DialogResult.Cancel)); Sketch.Click("m_mnuNewGraph_Click"); }
                Form[] w = Sketch.Form.MdiChildren;
                Sketch.Field<MenuItem>(Sketch.Form, "m_mnuTileVertical").PerformClick();
                bool vertical = w[0].Top == w[1].Top && w[0].Left != w[1].Left;
                Sketch.Field<MenuItem>(Sketch.Form, "m_mnuTileHorizontal").PerformClick();
                bool horizontal = w[0].Left == w[1].Left && w[0].Top != w[1].Top;
                Sketch.Field<MenuItem>(Sketch.Form, "m_mnuCascade").PerformClick();
                bool cascade = w[0].Left != w[1].Left && w[0].Top != w[1].Top;
                foreach (Form f in w) f.Close();
                return w.Length + " " + vertical + " " + horizontal + " " + cascade;
            });
            Assert.Equal("2 True True True", layout);
        }

        // Help > About opens the about window.
        [Fact]
        public void HelpAbout()
        {
            string seen = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { seen = f.GetType().Name; Sketch.Ok(f); });
                Sketch.Click("m_mnuHelpAbout_Click");
            });
            Assert.Equal("UIAbout", seen);
        }

        // The start asked for the latest version; a newer one is offered in UIUpdateVersion, and
        // Cancel keeps the program running. The check is not due again for a day.
        [Fact]
        public void UpdateCheckOffersANewerVersion()
        {
            string seen = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { seen = f.GetType().Name + ": " + Sketch.Controls(f).OfType<TextBox>().Single().Text; Sketch.Press(f, DialogResult.Cancel); });
                server.Release.Set();
                Until(() => seen != null);
            });
            Assert.Matches("^GET http://updates.example//Software//UpdateModuloSketch6.xml", server.Request);
            Assert.Equal("UIUpdateVersion: Versione nuova\r\n\r\nNuove funzioni", seen);
            Assert.True(Sketch.Run(() => Sketch.Form.Visible));
            Assert.Equal(DateTime.Today, App.Settings.LastUpdateCheck.Date);
        }

        // An exception no code catches is reported in UIUnhandledException (App.Main's handler).
        [Fact]
        public void UnhandledExceptionIsShown()
        {
            string seen = null;
            Exception error;
            try { throw new InvalidOperationException("guasto"); } catch (Exception e) { error = e; }
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { seen = f.GetType().Name + ": " + Sketch.Controls(f).OfType<TextBox>().Single().Text; Sketch.Ok(f); });
                typeof(App).GetMethod("CurrentDomain_UnhandledException", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { AppDomain.CurrentDomain, new UnhandledExceptionEventArgs(error, false) });
            });
            Assert.StartsWith("UIUnhandledException: Data:", seen);
            Assert.Contains("InvalidOperationException: guasto", seen);
        }
    }
}
