using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using System.Collections.Generic;
using System.Threading;
using Embedded.Tests.Services;
using global::PLCSketch.UI.HMIDesigner;
using Xunit;

namespace Embedded.Tests.PLCSketchSupervision
{
    // The HMI, operator-panel and supervision jobs, driven through the dialogs and project objects as MainForm's handlers do.
    public class SupervisionJobsTests
    {
        // A project in a fresh folder with one controller, made current as MainForm makes it.
        internal static Project NewProject()
        {
            var project = new Project { Name = "Plant", Path = Path.Combine(Path.GetTempPath(), "s23-" + Guid.NewGuid().ToString("N")) };
            Directory.CreateDirectory(project.Path);
            var plc = new PLC { Project = project, Name = "PLC1", Code = 10, Master = true };
            project.PLCs.Add(plc);
            App.CurrentProject = project;
            return project;
        }

        // Answers the dialogs a job opens: Yes where asked, else the accept (OK) button; their names are kept.
        internal class Answerer : IDisposable
        {
            public readonly List<string> Dialogs = new List<string>();
            // What the user types into a dialog of that type before it is answered.
            public string FileName;
            public readonly Dictionary<string, Action<Form>> Fill = new Dictionary<string, Action<Form>>();
            readonly System.Windows.Forms.Timer m_timer = new System.Windows.Forms.Timer { Interval = 100 };
            public Answerer(params Form[] own)
            {
                m_timer.Tick += delegate
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                        if (!f.IsDisposed && f.Visible && f.Modal && !own.Contains(f))
                        {
                            var buttons = Descendants(f).OfType<Button>().ToList();
                            Button b = buttons.FirstOrDefault(x => x.DialogResult == DialogResult.Yes) ?? f.GetType().GetField("btnOK", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance)?.GetValue(f) as Button ?? f.GetType().GetField("btnOk", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f) as Button ?? f.AcceptButton as Button ?? buttons.FirstOrDefault(x => x.DialogResult == DialogResult.OK) ?? buttons.FirstOrDefault(x => x.Text == "OK");
                            if (b == null) continue;
                            Dialogs.Add(f.GetType().Name + ": " + f.Text);
                            if (Fill.ContainsKey(f.GetType().Name)) Fill[f.GetType().Name](f);
                            ComboBox name = buttons.Count == 0 ? null : Descendants(f).OfType<ComboBox>().FirstOrDefault(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown);
                            if (name != null && FileName != null) name.Text = FileName;   // a file dialog
                            b.PerformClick();
                        }
                };
                m_timer.Start();
            }
            static IEnumerable<Control> Descendants(Control c)
            {
                foreach (Control x in c.Controls) { yield return x; foreach (Control y in Descendants(x)) yield return y; }
            }
            public Func<string> State = () => "";
            public void Until(Func<bool> done, int seconds = 90)
            {
                DateTime end = DateTime.Now.AddSeconds(seconds);
                while (!done())
                {
                    if (DateTime.Now > end) throw new TimeoutException("dialogs: " + string.Join(" | ", Dialogs) + "; " + State() + "; open: " + string.Join(",", Application.OpenForms.Cast<Form>().Select(f => f.GetType().Name + (f.IsDisposed ? "D" : "") + (f.Visible ? "V" : "") + (f.Modal ? "M" : ""))) + " tick " + m_timer.Enabled);
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
            }
            public void Dispose() { m_timer.Stop(); }
        }

        // The supervision project as Project.Load leaves it (EditorHelper's and the project's): WPFProject.Load and
        // CreateProject can't run under Mono (App is a WPF Application; the designer's resources carry a WPF attribute).
        internal static void WithSupervision(Project project)
        {
            var wpf = new SelriVo.Designer.WPFProject();
            Directory.CreateDirectory(Path.Combine(project.Path, "Supervision", "Images"));
            typeof(SelriVo.Designer.WPFProject).GetField("m_projectpath", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(wpf, new DirectoryInfo(Path.Combine(project.Path, "Supervision")));
            typeof(SelriVo.Designer.EditorHelper).GetField("m_project", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, wpf);
            project.WPFProject = wpf;
            project.Historians = wpf.Historians = new SelriVo.Historian.HistorianConfiguration();
        }

        internal static T Get<T>(object o, string field)
        {
            return (T)o.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public).GetValue(o);
        }

        internal static void Click(Form form, string button)
        {
            object b = Get<object>(form, button);
            if (b is ToolStripItem) ((ToolStripItem)b).PerformClick(); else ((Button)b).PerformClick();
            Application.DoEvents();
        }

        // Supervision > tele-alarms > properties (m_mnuAlarmProperty_Click): UITeleAlarm edits the alarm in place on OK.
        [Fact]
        public void TeleAlarmIsEdited()
        {
            NewProject();
            var alarm = new Scada.Server.Alarms.Alarm { Description = "New alarm", Tag = "Tele:PLC_0AH[Level]" };
            using (var dlg = new UITeleAlarm(alarm))
            {
                dlg.Show();
                Get<global::RalroVio.Controls.ExTextBox>(dlg, "txtDescription").Text = "Tank high";
                Get<global::RalroVio.Controls.SelectBox>(dlg, "cmbCondition").SelectedItem = "VALUEGT";
                Get<global::RalroVio.Controls.ExTextBox>(dlg, "txtParams").Text = "80";
                Get<global::RalroVio.Controls.SelectBox>(dlg, "cmbTFilter").SelectedItem = 30;
                Click(dlg, "btnOK");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
            }
            Assert.Equal("Tank high", alarm.Description);
            Assert.Equal("VALUEGT(80)", alarm.Condition);
            Assert.Equal(30, alarm.DurationFilter);
            Assert.Equal("Tele:PLC_0AH[Level]", alarm.Tag);
        }

        // Supervision > tele-trends: add (m_mnuSupervisionAddTrend_Click makes a ServerTrend), then properties:
        // UITeleTrend on a clone, a track added through UITeleTrack, OK hands back the edited trend.
        [Fact]
        public void TeleTrendGetsATrack()
        {
            Project project = NewProject();
            var trend = new SelriVo.DataLogger.ServerTrend { Name = "Trend1", Description = "Trend" };
            project.DataLogger.Trends.Add(trend);
            using (var dlg = new UITeleTrend((SelriVo.DataLogger.Trend)trend.Clone()))
            using (var answer = new Answerer(dlg))
            {
                answer.Fill["UITeleTrack"] = f => { Get<global::RalroVio.Controls.ExTextBox>(f, "txtItemID").Text = "Tele:PLC_0AH[Level]"; Get<global::RalroVio.Controls.ExTextBox>(f, "txtFilter").Text = "0.5"; };
                dlg.Show();
                Get<global::RalroVio.Controls.ExTextBox>(dlg, "txtDescription").Text = "Levels";
                Click(dlg, "btnAdd");
                Assert.Equal(1, Get<ListView>(dlg, "lstTracks").Items.Count);
                Click(dlg, "btnOK");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
                var column = (SelriVo.DataLogger.TrendColumnBase)dlg.Trend.Columns.Cast<object>().Single();
                Assert.Equal("Tele:PLC_0AH[Level]", column.ItemID);
                Assert.Equal(0.5, column.ValueFilter);
                Assert.Equal("Levels", dlg.Trend.Description);
                Assert.Empty(trend.Columns);
            }
        }

        static void Menu(Form form, string item)
        {
            Get<MenuItem>(form, item).PerformClick();
            Application.DoEvents();
        }

        // Panels > add (m_mnuPanelAdd_Click) then properties (m_mnuPanelProperties_Click): UIModifyPanelMenu2 builds the
        // menu to download: a group, a variables node in it (its node editor answered OK), a copy of it pasted into the
        // group, a deleted node; OK keeps the edited menu, Cancel puts the old one back.
        [Fact]
        public void OperatorPanelMenuIsEdited()
        {
            Project project = NewProject();
            var panel = new OperatorPanel { LinkToProject = true };
            project.Panels.Add(panel);
            using (var dlg = new UIModifyPanelMenu2(panel, project))
            using (var answer = new Answerer(dlg))
            {
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                Menu(dlg, "m_mnuAddGroupNode");
                TreeNode group = trw.SelectedNode;
                Menu(dlg, "m_mnuAddVariablesNode");
                Menu(dlg, "m_mnuProperties");
                Menu(dlg, "m_mnuCopy");
                trw.SelectedNode = group;
                Menu(dlg, "m_mnuPaste");
                Menu(dlg, "m_mnuAddClockNode");
                Menu(dlg, "m_mnuDelete");
                Click(dlg, "btnOK");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
                Assert.Contains(answer.Dialogs, d => d.StartsWith("UIPanelNodeEditVariables"));
            }
            var g = (GroupNode)panel.RootToDownload.Nodes.Cast<BaseNode>().Single();
            Assert.Equal(2, g.Nodes.Count);
            Assert.All(g.Nodes.Cast<BaseNode>(), n => Assert.IsType<VariablesNode>(n));
            Assert.NotSame(g.Nodes[0], g.Nodes[1]);

            using (var dlg = new UIModifyPanelMenu2(panel, project))
            {
                dlg.Show();
                Menu(dlg, "m_mnuAddGroupNode");
                Click(dlg, "btnCancel");
            }
            Assert.Same(g, panel.RootToDownload.Nodes.Cast<BaseNode>().Single());
        }

        // PLC > Modbus mapping (m_mnuPLCModbusMapping_Click): the controller's Modbus map as a third-party HMI, shown in
        // UIModifyHMITree and exported from there to CSV (var_name,address,data_type,description).
        [Fact]
        public void ModbusMapOfAPLCIsExportedToCSV()
        {
            Project project = NewProject();
            var plc = new DDCCompact { Project = project, Name = "DDC", Code = 12 };
            project.PLCs.Add(plc);
            HMI hmi = new HMI { Name = "Modbus", UseTele = true, Organization = HMI.Organizations.PLC, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            Assert.True(plc.GenerateHMIModbusbyPLC(ref hmi));
            string csv = Path.Combine(project.Path, "modbus.csv");
            using (var dlg = new UIModifyHMITree(hmi, project))
            using (var answer = new Answerer(dlg) { FileName = csv })
            {
                dlg.Show();
                Assert.Contains(Get<TreeView>(dlg, "trw").Nodes[0].Nodes.Cast<TreeNode>(), n => n.Text.Contains("System"));
                Click(dlg, "btnExport");
                answer.Until(() => File.Exists(csv) && answer.Dialogs.Count == 2);
            }
            string[] lines = File.ReadAllLines(csv);
            Assert.Contains(lines, l => l.Split(',')[1] == "HR7169" && l.Split(',')[2] == "BOOL");
        }

        static void Select(TreeView trw, Func<TreeNode, bool> which)
        {
            Func<TreeNodeCollection, TreeNode> find = null;
            find = nodes => nodes.Cast<TreeNode>().Select(n => which(n) ? n : find(n.Nodes)).FirstOrDefault(n => n != null);
            trw.SelectedNode = find(trw.Nodes);
        }

        // HMI > properties (m_mnuHMIProperties_Click): UIModifyHMITree edits a clone of the tele HMI: an analog tag added
        // beside a point, renamed in its node editor, copied and pasted into the group, the copy deleted; OK hands the
        // edited clone back (the caller puts it in the project in place of the old one).
        [Fact]
        public void HMIPropertiesAreEdited()
        {
            Project project = NewProject();
            HMI tele = (HMI)project.HMIs[0];
            project.GenerateHMIbyPLC(ref tele);
            using (var dlg = new UIModifyHMITree(tele, project))
            using (var answer = new Answerer(dlg))
            {
                answer.Fill["UIHMINodeEdit"] = f => { var grid = f.Controls.OfType<DataGridView>().Single(); grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Name").Cells[1].Value = "Level"; };
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                Select(trw, n => n.Tag is HMIBaseNode);
                HMINodeGroup group = ((HMINode)trw.SelectedNode.Tag).Parent as HMINodeGroup;
                int points = group.Nodes.Count;
                Menu(dlg, "m_mnuAddAnalogTag");
                Select(trw, n => n.Tag is HMINode && ((HMINode)n.Tag).Name == "New");
                Menu(dlg, "m_mnuProperties");
                Menu(dlg, "m_mnuCopy");
                Menu(dlg, "m_mnuPaste");
                Select(trw, n => n.Tag is HMINode && ((HMINode)n.Tag).Name == "Level" && n != trw.SelectedNode);
                Menu(dlg, "m_mnuDelete");
                Click(dlg, "btnOK");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
                Assert.Equal(points + 1, group.Nodes.Count);
                HMINode level = group.Nodes.Cast<HMINode>().Single(n => n.Name == "Level");
                Assert.IsType<HMIAnalogNode>(level);
                Assert.Same(group, level.Parent);
                Assert.DoesNotContain(tele.Root.Nodes.Cast<HMINode>(), n => n == group);
            }
        }

        // HMI > save to file / add from file (UIModifyHMITree): a device's group saved as an HMI file, then loaded back
        // into the HMI; its points carry one code, so UIExternalHMIWizard asks a code range and a copy is made per code.
        [Fact]
        public void HMIFileIsSavedAndLoadedForACodeRange()
        {
            Project project = NewProject();
            var hmi = new HMI { Name = "Devices", UseTele = true, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            var inverter = new HMINodeGroup("Inverter");
            hmi.Root.AddNode(inverter);
            inverter.AddNode(new HMIAnalogNode { Name = "Fout", Code = 5, Address = 300200, Len = 2 });
            inverter.AddNode(new HMIAnalogNode { Name = "Iout", Code = 5, Address = 300201, Len = 2 });
            string file = Path.Combine(project.Path, "inverter.hmi");
            using (var dlg = new UIModifyHMITree(hmi, project))
            using (var answer = new Answerer(dlg) { FileName = file })
            {
                answer.Fill["UIExternalHMIWizard"] = f => { Get<NumericUpDown>(f, "udCodeL").Value = 3; Get<NumericUpDown>(f, "udCodeH").Value = 4; };
                // The HMI file dialogs open on the runner's Devices folder, which doesn't exist: Mono opens them where its last
                // file dialog closed, and deadlocks closing one that lists pictures. A dialog closed on the project's folder first.
                using (var own = new SaveFileDialog { InitialDirectory = project.Path }) own.ShowDialog();
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                Select(trw, n => n.Tag is HMINodeGroup && ((HMINode)n.Tag).Name == "Inverter");
                Menu(dlg, "m_mnuHMISaveToFile");
                Assert.True(File.Exists(file));
                // The file takes the points with code 1; the group in the edited tree keeps its own.
                Assert.Equal(5, ((HMIBaseNode)((HMINodeGroup)trw.SelectedNode.Tag).Nodes[0]).Code);
                trw.SelectedNode = trw.Nodes[0];
                Menu(dlg, "m_mnuHMIAddFromFile");
                Click(dlg, "btnOK");
                Assert.Contains(answer.Dialogs, d => d.StartsWith("UIExternalHMIWizard"));
                var groups = dlg.HMI.Root.Nodes.Cast<HMINodeGroup>().ToList();
                Assert.Equal(new[] { "Inverter", "Dev_03H", "Dev_04H" }, groups.Select(g => g.Name));
                Assert.All(groups[1].Nodes.Cast<HMIBaseNode>(), n => Assert.Equal(3, n.Code));
                Assert.All(groups[2].Nodes.Cast<HMIBaseNode>(), n => Assert.Equal(4, n.Code));
                Assert.Equal(new[] { "Fout", "Iout" }, groups[2].Nodes.Cast<HMINode>().Select(n => n.Name));
            }
        }

        // HMI tree > add from file (UIModifyHMITree), on a file that holds no HMI: the user is told it can't be read.
        [Fact]
        public void HMIFileThatCannotBeReadIsReportedInTheTree()
        {
            Project project = NewProject();
            var hmi = new HMI { Name = "Devices", UseTele = true, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            string file = Path.Combine(project.Path, "notes.hmi");
            File.WriteAllText(file, "not an HMI");
            using (var dlg = new UIModifyHMITree(hmi, project))
            using (var answer = new Answerer(dlg) { FileName = file })
            {
                using (var own = new OpenFileDialog { InitialDirectory = project.Path }) own.ShowDialog();
                dlg.Show();
                Get<TreeView>(dlg, "trw").SelectedNode = Get<TreeView>(dlg, "trw").Nodes[0];
                Menu(dlg, "m_mnuHMIAddFromFile");
                Assert.Contains(answer.Dialogs, d => d.StartsWith("MessageBox"));
                Assert.Empty(dlg.HMI.Root.Nodes);
            }
        }

        // HMI tree (UIModifyHMITree): a group dragged without Ctrl onto the middle of a group inside it stays where it was.
        [Fact]
        public void HMIGroupDroppedIntoItsOwnSubgroupIsKept()
        {
            Project project = NewProject();
            var hmi = new HMI { Name = "Devices", UseTele = true, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            var plant = new HMINodeGroup("Plant");
            hmi.Root.AddNode(plant);
            plant.AddNode(new HMINodeGroup("Boiler"));
            using (var dlg = new UIModifyHMITree(hmi, project))
            {
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                Select(trw, n => n.Tag is HMINodeGroup && ((HMINode)n.Tag).Name == "Plant");
                trw.SelectedNode.Expand();
                TreeNode boiler = trw.SelectedNode.Nodes[0];
                var data = new DataObject();
                data.SetData(new dropobject(trw.SelectedNode));
                var at = trw.PointToScreen(new System.Drawing.Point(boiler.Bounds.X + 5, boiler.Bounds.Y + boiler.Bounds.Height / 2));
                typeof(UIModifyHMITree).GetMethod("trw_DragDrop", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(dlg, new object[] { trw, new DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.All, DragDropEffects.Move) });
                HMINodeGroup kept = dlg.HMI.Root.Nodes.Cast<HMINodeGroup>().Single();
                Assert.Equal("Plant", kept.Name);
                Assert.Equal("Boiler", kept.Nodes.Cast<HMINode>().Single().Name);
            }
        }

        // HMI tree (UIModifyHMITree): a tag dragged onto the top or bottom edge of the root (which has no parent to put
        // it beside) is moved into the root.
        [Fact]
        public void HMITagDroppedOnTheRootsEdgeMovesIntoTheRoot()
        {
            Project project = NewProject();
            var hmi = new HMI { Name = "Devices", UseTele = true, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            var plant = new HMINodeGroup("Plant");
            hmi.Root.AddNode(plant);
            plant.AddNode(new HMIAnalogNode { Name = "Fout" });
            plant.AddNode(new HMIAnalogNode { Name = "Iout" });
            using (var dlg = new UIModifyHMITree(hmi, project))
            {
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                TreeNode root = trw.Nodes[0];
                foreach (int y in new[] { root.Bounds.Y + 1, root.Bounds.Bottom - 1 })
                {
                    Select(trw, n => n.Tag is HMIAnalogNode && n.Parent != root);
                    var data = new DataObject();
                    data.SetData(new dropobject(trw.SelectedNode));
                    var at = trw.PointToScreen(new System.Drawing.Point(root.Bounds.X + 5, y));
                    typeof(UIModifyHMITree).GetMethod("trw_DragDrop", BindingFlags.NonPublic | BindingFlags.Instance)
                        .Invoke(dlg, new object[] { trw, new DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.All, DragDropEffects.Move) });
                }
                Assert.Equal(new[] { "Plant", "Fout", "Iout" }, dlg.HMI.Root.Nodes.Cast<HMINode>().Select(n => n.Name));
                Assert.Empty(((HMINodeGroup)dlg.HMI.Root.Nodes[0]).Nodes);
            }
        }

        // HMI tree (UIModifyHMITree): Substitute and Offset substitute on a leaf tag rewrite that tag's remark and address.
        [Fact]
        public void LeafTagIsSubstituted()
        {
            Project project = NewProject();
            var hmi = new HMI { Name = "Devices", UseTele = true, HMIType = HMI.HMITypes.Namespace, ExportType = HMI.ExportTypes.THIRD_PART };
            hmi.Root.AddNode(new HMIAnalogNode { Name = "Fout", Remark = "Pump 1 frequency", Code = 5, Address = 300200, Len = 2 });
            using (var dlg = new UIModifyHMITree(hmi, project))
            using (var answer = new Answerer(dlg))
            {
                answer.Fill["UISubstitute"] = f => { Get<TextBox>(f, "txtOriginal").Text = "Pump 1"; Get<TextBox>(f, "txtNew").Text = "Pump 2"; };
                answer.Fill["UIOffsetSubstitute"] = f => Get<NumericUpDown>(f, "numOffset").Value = 10;
                dlg.Show();
                var trw = Get<TreeView>(dlg, "trw");
                Select(trw, n => n.Tag is HMIAnalogNode);
                Menu(dlg, "m_mnuSubstitute");
                Assert.Equal("Pump 2 frequency", ((HMINode)trw.SelectedNode.Tag).Remark);
                Menu(dlg, "m_mnuOffsetSubstitute");
                Assert.Equal(300210, ((HMIBaseNode)trw.SelectedNode.Tag).Address);
            }
        }

        // Supervision > scripts (double click): UIScriptEditor starts a project without a script from the entry code and
        // hands the edited text back to the project when it closes.
        [Fact]
        public void ProjectScriptIsEdited()
        {
            Project project = NewProject();
            project.Script = "";
            using (var dlg = new global::PLCSketch.ScriptEditor.UIScriptEditor())
            {
                dlg.Show();
                var code = dlg.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(c.Controls.Cast<Control>())).OfType<TextBoxBase>().Single();
                Assert.NotEqual("", code.Text);
                Assert.Equal(code.Text, project.Script);
                code.Text += "\n// pumps";
                dlg.Close();
            }
            Assert.EndsWith("// pumps", project.Script);
        }

        [Fact]
        public void HMIWizardGeneratesTheNamespaceOfThePLCs()
        {
            Project project = NewProject();
            HMI r = new HMI();
            using (var dlg = new UIHMIWizard(ref r, project))
            {
                dlg.Show();
                Click(dlg, "btnNext");
                Get<RadioButton>(dlg, "rdbOPCServer").Checked = true;
                Click(dlg, "btnNext");
                Click(dlg, "btnNext");
                Click(dlg, "btnClose");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
            }
            Assert.Equal(HMI.ExportTypes.OPC_DATABASE, r.ExportType);
            Assert.Equal("Plant.opc", r.ExportFileName);
            var plcgroup = r.Root.Nodes.Cast<HMINode>().Single();
            Assert.Equal("PLC_0AH", plcgroup.Name);
            Assert.NotEmpty(((HMINodeGroup)plcgroup).Nodes);
        }

        // UITeleTrend's sample time picked as "2 min" is saved as two minutes (in ms).
        [Fact]
        public void TeleTrendSavesTheSampleTimeShown()
        {
            Project project = NewProject();
            var trend = new SelriVo.DataLogger.ServerTrend { Name = "Trend1", Description = "Trend" };
            project.DataLogger.Trends.Add(trend);
            using (var dlg = new UITeleTrend((SelriVo.DataLogger.Trend)trend.Clone()))
            {
                dlg.Show();
                var box = Get<global::RalroVio.Controls.SelectBox>(dlg, "cmbSampleTime");
                for (int i = 0; i < box.Count && box.SelectedText != "2 min"; i++) box.SelectedIndex = i;
                Click(dlg, "btnOK");
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
                Assert.Equal(2 * 60 * 1000, dlg.Trend.SampleTime);
            }
        }
    }
}

namespace Embedded.Tests.PLCSketchSupervision
{
    // The server with its agent where UIExportWeb looks for it: the server's host, port 9999.
    public class AgentOn9999 : ServicesFixture { public AgentOn9999() : base(9999) { } }

    public class UploadToServerTests : IClassFixture<AgentOn9999>
    {
        readonly AgentOn9999 m_server;
        public UploadToServerTests(AgentOn9999 server) { m_server = server; }

        static string Res(string name)
        {
            return (string)typeof(App).Assembly.GetType("PLCSketch.Resources.ResStrings").GetProperty(name, BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public).GetValue(null);
        }

        // File > Supervision > upload: UIExportWeb logs in, picks the slot, uploads plant, OPC namespace of the tele HMI,
        // users and trends, reloads the plant, logs out and has the agent restart the HMI service. Where and as whom it
        // uploads, and the plant's name and description, are set on Supervision > Properties (UIProject's TELE page).
        [Fact]
        public void SupervisionProjectIsUploadedToTheServer()
        {
            Project project = SupervisionJobsTests.NewProject();
            SupervisionJobsTests.WithSupervision(project);
            HMI tele = (HMI)project.HMIs[0];
            project.GenerateHMIbyPLC(ref tele);
            using (var page = new UIProject(project, UIProject.FirstWindow.TELE))
            {
                page.Show();
                var boxes = page.Controls.OfType<TabControl>().Single().SelectedTab.Controls.OfType<TextBox>().ToList();
                string[] values = { "Plant", "Uploaded plant", new Uri(m_server.Configuration.ConfigurationEndPoint).Authority, "admin", "admin" };
                for (int i = 0; i < values.Length; i++) boxes[i].Text = values[i];
                ((Button)page.AcceptButton).PerformClick();
                Assert.Equal(DialogResult.OK, page.DialogResult);
            }
            project.WPFProject.UserConfiguration.Users.Add(new Scada.Server.Security.User("Operator", "operator", "operator1", Scada.Server.Security.User.SecurityCategories.Supervisor));
            Upload();
            Assert.Contains("<Name>Plant</Name>", File.ReadAllText(m_server.DataPath + "/Plants.xml"));
            Assert.Contains("<Description>Uploaded plant</Description>", File.ReadAllText(m_server.DataPath + "/Plants.xml"));
            // The tele HMI's points, on the slot's channel, addressed to the controller's code.
            var items = SelriVo.IO.OPCNet.Namespace.OPCNetNamespace.Load(m_server.DataPath + "/Namespace.xml").Items;
            Assert.NotEmpty(items);
            Assert.All(items, i => { Assert.StartsWith("CH1:", i.ItemID); Assert.Equal(10, i.Node); });
            Assert.Contains("operator", File.ReadAllText(m_server.DataPath + "/Users.xml"));
        }

        // Supervision > scripts: a new project's script (the editor's entry code), saved with the project (File > Save)
        // and uploaded, becomes the plant's script on the server, which compiles it when it reloads the plant.
        [Fact]
        public void NewProjectScriptIsUploadedAndCompiles()
        {
            Project project = SupervisionJobsTests.NewProject();
            SupervisionJobsTests.WithSupervision(project);
            new global::PLCSketch.ScriptEditor.UIScriptEditor().Dispose();
            Project.Save(project);
            var opc = project.WPFProject.OPCConfiguration;
            opc.SelriVoServerIP = new Uri(m_server.Configuration.ConfigurationEndPoint).Authority;
            opc.SelriVoServerUsername = opc.SelriVoServerPassword = "admin";
            int before = m_server.Output.Length;
            Upload();
            Assert.Equal(project.Script, File.ReadAllText(m_server.DataPath + "/Script.cs"));
            Func<string> log = () => m_server.Output.Substring(before);
            for (DateTime end = DateTime.Now.AddSeconds(30); DateTime.Now < end && !log().Contains("Script compiled successfully Demo") && !log().Contains("Cannot compile script");) Thread.Sleep(100);
            Assert.DoesNotContain("Cannot compile script", log());
        }

        // File > Supervision > upload: a server that stops once the slot is chosen makes the upload's next call fail;
        // the failure is listed.
        [Fact]
        public void UploadToAServerThatStopsShowsTheError()
        {
            var server = new ServicesFixture();
            Project project = SupervisionJobsTests.NewProject();
            SupervisionJobsTests.WithSupervision(project);
            var opc = project.WPFProject.OPCConfiguration;
            opc.SelriVoServerIP = new Uri(server.Configuration.ConfigurationEndPoint).Authority;
            opc.SelriVoServerUsername = opc.SelriVoServerPassword = "admin";
            using (var dlg = new UIExportWeb())
            using (var answer = new SupervisionJobsTests.Answerer(dlg))
            {
                answer.Fill["MessageBoxForm"] = f => server.Dispose();
                dlg.Show();
                SupervisionJobsTests.Click(dlg, "btnUpload");
                var list = SupervisionJobsTests.Get<ListView>(dlg, "lstDownloadOperations");
                string error = Res("STRING_EXPORTWEB_ERROR").Split('{')[0];
                answer.Until(() => list.Items.Cast<ListViewItem>().Any(i => i.Text.StartsWith(error)), 30);
            }
        }

        void Upload()
        {
            using (var dlg = new UIExportWeb())
            using (var answer = new SupervisionJobsTests.Answerer(dlg))
            {
                dlg.Show();
                SupervisionJobsTests.Click(dlg, "btnUpload");
                var list = SupervisionJobsTests.Get<ListView>(dlg, "lstDownloadOperations");
                Func<string> last = () => list.Items.Count == 0 ? "" : list.Items[list.Items.Count - 1].Text;
                answer.State = () => string.Join(" | ", list.Items.Cast<ListViewItem>().Select(i => i.Text));
                answer.Until(() => last() == Res("STRING_EXPORTWEB_SUCCESS") || last() == Res("STRING_EXPORTWEB_FAILED"));
                Assert.True(last() == Res("STRING_EXPORTWEB_SUCCESS"), string.Join("\n", list.Items.Cast<ListViewItem>().Select(i => i.Text)));
                Assert.Contains(list.Items.Cast<ListViewItem>(), i => i.Text == Res("STRING_EXPORTWEB_RESTARTSERVERSUCCEDED"));
            }
        }
    }
}
