using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using Embedded.Tests.PLCSketchProject;
using Xunit;

namespace Embedded.Tests.PLCSketchSupervisionMain
{
    // The supervision jobs picked from the main window's menus (File > New project first), with the
    // explorer node selected that each menu belongs to. A folder of its own: the main window does not share a
    // process with PLCSketchSupervision's dialogs, which run on the test thread.
    [Collection("Sketch")]
    public class MainWindowJobsTests
    {
        static Project project;

        static Project Project()
        {
            if (project == null)
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Supervision"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                project = Sketch.Form.Project;
            }
            return project;
        }

        static void Menu(string item) { Sketch.Field<MenuItem>(Sketch.Form, item).PerformClick(); }

        static Action<Form> Codes(int low, int high)
        {
            return f => { Sketch.Get<NumericUpDown>(f, "udCodeL").Value = low; Sketch.Get<NumericUpDown>(f, "udCodeH").Value = high; Sketch.Click(Sketch.Get<Control>(f, "btnOk")); };
        }

        static string[] Names(System.Collections.IEnumerable nodes) { return nodes.Cast<HMINode>().Select(n => n.Name).ToArray(); }

        // HMI > third-party devices: on the HMI group a device makes a new HMI (Scada_1), on that HMI
        // the next devices add their groups to it; the wizard asks the range of device codes.
        [Fact]
        public void ThirdPartyDevicesMakeTheirHMI()
        {
            HMI hmi = Sketch.Run(() =>
            {
                Project();
                Sketch.Select(n => n is HMIsNode);
                Sketch.Answer(Codes(2, 3));
                Menu("m_mnuHMIAddExternal_DeltaOhm_HD46");
                Sketch.Answer(Codes(4, 4));
                Menu("m_mnuHMIAddExternal_4Noks_Gateway485");
                Menu("m_mnuHMIAddExternal_TM");
                Sketch.Answer(Codes(1, 2));
                Menu("m_mnuHMIAddExternal_Enocean_SAB05");
                return (HMI)Sketch.Explorer.SelectedNode.Tag;
            });
            Assert.Equal("Scada_1", hmi.Name);
            Assert.Contains(hmi, project.HMIs.Cast<HMI>());
            Assert.Equal(new[] { "Sensor_2", "Sensor_3", "Gateway_4", "RT", "Valves" }, Names(hmi.Root.Nodes));
            var sensor = (HMINodeGroup)hmi.Root.Nodes[1];
            Assert.Equal(new[] { "CO2", "T", "UR", "Trug" }, Names(sensor.Nodes));
            Assert.All(sensor.Nodes.Cast<HMIBaseNode>(), n => Assert.Equal(3, n.Code));
            Assert.Equal(24, ((HMINodeGroup)hmi.Root.Nodes[3]).Nodes.Count);
            Assert.Contains(((HMINodeGroup)hmi.Root.Nodes[2]).Nodes.Cast<HMINode>(), n => n.Name == "Router_8");
            Assert.Equal(2, ((HMINodeGroup)hmi.Root.Nodes[4]).Nodes.Cast<HMINode>().Count(n => n is HMINodeGroup));
        }

        // HMI > third-party devices > Delta Ohm: the T/UR/CO2 sensor (HD46) and the CO2 one (HD45)
        // read every point over Modbus RTU, as their group and the HMI do.
        [Fact]
        public void DeltaOhmSensorsReadEveryPointOverTheirGroupsProtocol()
        {
            HMI hmi = Sketch.Run(() =>
            {
                Project();
                Sketch.Select(n => n is HMIsNode);
                Sketch.Answer(Codes(5, 5));
                Menu("m_mnuHMIAddExternal_DeltaOhm_HD46");
                Sketch.Answer(Codes(6, 6));
                Menu("m_mnuHMIAddExternal_DeltaOhm_HD45");
                return (HMI)Sketch.Explorer.SelectedNode.Tag;
            });
            Assert.Equal(new[] { "Sensor_5", "Sensor_6" }, Names(hmi.Root.Nodes));
            Assert.Equal(new[] { "CO2" }, Names(((HMINodeGroup)hmi.Root.Nodes[1]).Nodes));
            foreach (HMINodeGroup sensor in hmi.Root.Nodes)
            {
                Assert.Equal(HMINode.Protocols.DRIVER_MODBUSRTU, sensor.Protocol);
                Assert.All(sensor.Nodes.Cast<HMINode>(), n => Assert.Equal(HMINode.Protocols.DRIVER_MODBUSRTU, n.Protocol));
            }
        }

        // HMI > save to file: the file takes the device's points with code 1 (the import's wizard gives them theirs);
        // the HMI in the project keeps its own code.
        [Fact]
        public void HMISavedToFileKeepsItsCodesInTheProject()
        {
            string file = Path.Combine(Sketch.Root, "sensor.hmi");
            int code = Sketch.Run(() =>
            {
                Project();
                Sketch.Select(n => n is HMIsNode);
                Sketch.Answer(Codes(7, 7));
                Menu("m_mnuHMIAddExternal_DeltaOhm_HD45");
                HMI hmi = (HMI)Sketch.Explorer.SelectedNode.Tag;
                // The dialog opens on the runner's Devices folder, which doesn't exist: Mono opens it where its last file
                // dialog closed, and deadlocks closing one that lists pictures. A dialog closed on the test's folder first.
                Sketch.Answer(f => Sketch.Open(f, file), f => Sketch.Open(f, file));
                using (var own = new SaveFileDialog { InitialDirectory = Sketch.Root }) own.ShowDialog();
                Sketch.Click("m_mnuHMISaveToFile_Click");
                Sketch.Click("m_mnuHMIDelete_Click");
                return ((HMIBaseNode)((HMINodeGroup)hmi.Root.Nodes[0]).Nodes[0]).Code;
            });
            using (var saved = File.OpenRead(file))
                Assert.Equal(1, ((HMIBaseNode)((HMINodeGroup)((HMI)new global::LorleLor.Serialization.BinarySerializer().Deserialize(saved)).Root.Nodes[0]).Nodes[0]).Code);
            Assert.Equal(7, code);
        }

        // HMI > add from file, on a file that holds no HMI: the user is told it can't be read, and nothing is added.
        [Fact]
        public void HMIFileThatCannotBeReadIsReported()
        {
            string file = Path.Combine(Sketch.Root, "notes.hmi");
            Sketch.Run(() =>
            {
                Project();
                File.WriteAllText(file, "not an HMI");
                int count = project.HMIs.Count;
                Sketch.Select(n => n is HMIsNode);
                Sketch.Answer(f => Sketch.Open(f, file), f => Sketch.Open(f, file));
                using (var own = new OpenFileDialog { InitialDirectory = Sketch.Root }) own.ShowDialog();
                Sketch.Click("m_mnuHMIAddFromFile_Click");
                Assert.Equal(count, project.HMIs.Count);
            });
            Assert.Contains(Sketch.Seen, s => s.StartsWith("MessageBox"));
        }

        // HMI and Panels > copy, paste (on the group) and delete (answered Yes): each reaches the project's list.
        [Fact]
        public void HMIAndPanelAreCopiedPastedAndDeleted()
        {
            Sketch.Run(() =>
            {
                Project();
                HMI tele = (HMI)Sketch.Select(n => n is HMITreeNode).Tag;
                Sketch.Click("m_mnuHMICopy_Click");
                Sketch.Select(n => n is HMIsNode);
                Sketch.Click("m_mnuHMIPaste_Click");
                HMI copy = project.HMIs.Cast<HMI>().Single(h => h.Name == "Copy " + tele.Name);
                Assert.NotSame(tele.Root, copy.Root);
                Sketch.Select(n => n.Tag == copy);
                Sketch.Click("m_mnuHMIDelete_Click");
                Assert.DoesNotContain(copy, project.HMIs.Cast<HMI>());
                Assert.DoesNotContain(Sketch.All(Sketch.Explorer.Nodes), n => n.Tag == copy);

                Sketch.Select(n => n is PanelsNode);
                // Adding rebuilds the project: its log goes to a box of its own (Mono's TextBox, scrolling
                // under Xvfb, can wait on X for good).
                TextBox output = App.OutputWindow;
                App.OutputWindow = new TextBox();
                try { Sketch.Click("m_mnuPanelAdd_Click"); } finally { App.OutputWindow = output; }
                OperatorPanel panel = project.Panels.Single();
                Sketch.Click("m_mnuPanelCopy_Click");
                Sketch.Click("m_mnuPanelPaste_Click");
                Assert.Equal(2, project.Panels.Count);
                Assert.Equal(2, Sketch.All(Sketch.Explorer.Nodes).Count(n => n is PanelTreeNode));
                Sketch.Select(n => n.Tag == panel);
                Sketch.Click("m_mnuPanelDelete_Click");
                Assert.Equal("Copy " + panel.Name, project.Panels.Single().Name);
            });
        }

        // HMI > paste twice of one copied HMI: the second copy takes a name of its own.
        [Fact]
        public void PastingAnHMITwiceGivesEachCopyItsOwnName()
        {
            string name = null;
            string[] names = Sketch.Run(() =>
            {
                Project();
                name = ((HMI)Sketch.Select(n => n is HMITreeNode).Tag).Name;
                Sketch.Click("m_mnuHMICopy_Click");
                Sketch.Select(n => n is HMIsNode);
                Sketch.Click("m_mnuHMIPaste_Click");
                Sketch.Select(n => n is HMIsNode);
                Sketch.Click("m_mnuHMIPaste_Click");
                HMI[] copies = project.HMIs.Cast<HMI>().Where(h => h.Name.StartsWith("Copy " + name)).ToArray();
                foreach (HMI copy in copies) { Sketch.Select(n => n.Tag == copy); Sketch.Click("m_mnuHMIDelete_Click"); }
                return copies.Select(h => h.Name).ToArray();
            });
            Assert.Equal(new[] { "Copy " + name, "Copy " + name + "_1" }, names);
        }

        static T Text<T>(Form f, string name, string text) where T : Control { T c = Sketch.Get<T>(f, name); c.Text = text; return c; }

        // Historians > add, properties (UIHistorianProperties: renamed, a value column added), OK: the historian's
        // trend is made from its columns; remove (answered Yes) takes the historian and its trend away.
        [Fact]
        public void HistorianMakesItsTrend()
        {
            Sketch.Run(() =>
            {
                Project();
                Sketch.Select(n => n is HistoriansNode);
                Sketch.Click("m_mnuSupervisionAddHistorian_Click");
                var historian = (SelriVo.Historian.HistorianDataTable)Sketch.Explorer.SelectedNode.Tag;
                Sketch.Answer(f =>
                {
                    Text<Control>(f, "txtName", "Boiler");
                    Text<Control>(f, "txtDBTable", "BoilerData");
                    Sketch.Get<global::RalroVio.Controls.SelectBox>(f, "cmbCacheSize").SelectedItem = 10;   // a new one has none
                    Sketch.Get<TabControl>(f, "tabControl1").SelectedTab = Sketch.Get<TabPage>(f, "tabPage2");
                    Sketch.Click(Sketch.Get<Button>(f, "btnAddSimpleCol"));
                    Sketch.Click(Sketch.Get<Control>(f, "btnOk"));
                }, f => { Text<Control>(f, "txtDescription", "Flow"); Sketch.Click(Sketch.Get<Control>(f, "btnOk")); });
                Sketch.Click("m_mnuHistorianProperty_Click");
                Assert.Equal("Boiler", historian.Name);
                var trend = project.DataLogger.Trends.OfType<SelriVo.DataLogger.HistorianDB>().Single();
                Assert.Equal("Boiler", trend.Name);
                Assert.Equal("BoilerData", trend.DBTableName);
                Assert.NotEmpty(trend.Columns);
                Assert.All(trend.Columns.Cast<SelriVo.DataLogger.TrendHistorianDBColumn>(), c => Assert.StartsWith("Flow", c.Description));
                Assert.Contains(Sketch.All(Sketch.Explorer.Nodes), n => n is TrendNode && n.Text == "Boiler");

                Sketch.Select(n => n is HistorianNode);
                Sketch.Click("m_mnuSupervisionRemoveHistorian_Click");
                Assert.Empty(project.Historians.HistorianDataTables);
                Assert.DoesNotContain(trend, project.DataLogger.Trends.Cast<object>());
            });
        }

        // Users > add, properties (UIUser), remove: the supervision's user list follows.
        [Fact]
        public void UserIsAddedEditedAndRemoved()
        {
            Sketch.Run(() =>
            {
                var users = Project().WPFProject.UserConfiguration.Users;
                int count = users.Count;
                Sketch.Select(n => n is UsersNode);
                Sketch.Click("m_mnuSupervisionAddUser_Click");
                var user = (Scada.Server.Security.User)Sketch.Explorer.SelectedNode.Tag;
                Assert.Contains(user, users);
                Sketch.Answer(f =>
                {
                    var boxes = Sketch.Controls(f).OfType<TextBox>().ToList();
                    boxes[0].Text = "Operator";
                    boxes[1].Text = "op";
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuUserProperty_Click");
                Assert.Equal("op", user.UserName);
                Assert.Equal("Operator", Sketch.Explorer.SelectedNode.Text);
                Sketch.Click("m_mnuSupervisionRemoveUser_Click");
                Assert.Equal(count, users.Count);
                Assert.DoesNotContain(user, users);
            });
        }

        // Trends > properties: a SQL view trend opens UITeleHistorianTrend (renamed, answered Yes; a historian
        // track added, then deleted), a DDC trend (as an old project's conversion leaves it) UITeleDDCTrend; OK puts the edited
        // copy in the project in the trend's place.
        [Fact]
        public void TrendPropertiesEditTheirKind()
        {
            Sketch.Run(() =>
            {
                var trends = Project().DataLogger.Trends;
                Sketch.Select(n => n is TrendsNode);
                Sketch.Click("m_mnuSupervisionAddSQLViewTrend_Click");
                Sketch.Answer(f =>
                {
                    Text<Control>(f, "txtName", "Energy");
                    Text<Control>(f, "txtDBTable", "Meters");
                    Sketch.Click(Sketch.Get<Button>(f, "btnAdd"));
                    Sketch.Ok(f);
                }, f => { Text<Control>(f, "txtItemID", "Tele:PLC[kWh]"); Sketch.Ok(f); });
                Sketch.Click("m_mnuTrendProperty_Click");
                var sql = (SelriVo.DataLogger.HistorianTrend)trends.Cast<object>().Single();
                Assert.Equal("Energy", sql.Name);
                Assert.Equal("Meters", sql.DBTableName);
                Assert.Equal("Tele:PLC[kWh]", ((SelriVo.DataLogger.TrendColumnBase)sql.Columns.Cast<object>().Single()).ItemID);
                // Its track deleted (answered Yes), OK leaves the trend without it.
                Sketch.Select(n => n is TrendNode && n.Text == "Energy");
                Sketch.Answer(f => { Sketch.Get<ListView>(f, "lstTracks").Items[0].Selected = true; Sketch.Click(Sketch.Get<Button>(f, "btnDelete")); Sketch.Ok(f); });
                Sketch.Click("m_mnuTrendProperty_Click");
                Assert.Empty(((SelriVo.DataLogger.Trend)trends[0]).Columns);

                trends.Add(new SelriVo.DataLogger.DDCTrend { Name = "DDC1", Description = "Trend" });
                typeof(MainForm).GetMethod("RefillTeleTrends", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Sketch.Form, null);
                Sketch.Select(n => n is TrendNode && n.Text == "DDC1");
                Sketch.Answer(f => { Text<Control>(f, "txtDescription", "Logger"); Sketch.Ok(f); });
                Sketch.Click("m_mnuTrendProperty_Click");
                Assert.Equal("Logger", ((SelriVo.DataLogger.Trend)trends[1]).Description);
                Assert.IsType<SelriVo.DataLogger.DDCTrend>(trends[1]);
            });
        }

        // Synoptics > add (twice), remove (answered Yes). (Ordering, and the save that gathers the OPC points
        // the synoptics name, go through the XAML parser, whose types hold WPF fields: they stop there under Mono.)
        [Fact]
        public void SynopticsAreAddedAndRemoved()
        {
            Sketch.Run(() =>
            {
                var wpf = Project().WPFProject;
                Sketch.Select(n => n is SynopticsNode);
                Menu("m_mnuSupervisionAddSynoptic");
                Menu("m_mnuSupervisionAddSynoptic");
                var synoptics = wpf.Synoptics.ToList();
                Assert.Equal(2, synoptics.Count);
                Assert.Equal(2, Sketch.All(Sketch.Explorer.Nodes).OfType<SynopticNode>().Count());
                Sketch.Select(n => n.Tag == synoptics[0]);
                Sketch.Click("m_mnuSupervisionRemoveSynoptic_Click");
                Assert.Equal(new[] { synoptics[1] }, wpf.Synoptics);
                Assert.Single(Sketch.All(Sketch.Explorer.Nodes).OfType<SynopticNode>());

            });
        }

        // Synoptics' menu (the explorer's): Add touch, touch 10 and widget synoptic each add a synoptic of their kind.
        [Fact]
        public void TouchAndWidgetSynopticsAreAdded()
        {
            Sketch.Run(() =>
            {
                var wpf = Project().WPFProject;
                Sketch.Select(n => n is SynopticsNode);
                var menu = Sketch.Field<ContextMenu>(Sketch.Form, "m_mnuSupervisionExplorer").MenuItems;
                var added = new System.Collections.Generic.List<SelriVo.Designer.WPFSynoptic>();
                for (int i = 2; i <= 4; i++)
                {
                    int count = wpf.Synoptics.Count;
                    menu[i].PerformClick();
                    Assert.Equal(count + 1, wpf.Synoptics.Count);
                    added.Add(wpf.Synoptics.Last());
                    Assert.Same(added.Last(), Sketch.Explorer.SelectedNode.Tag);
                }
                var xaml = added.Select(syn => File.ReadAllText(Path.Combine(wpf.ProjectPath, syn.Name + ".xaml"))).ToList();
                Assert.Contains("Width=\"800\" Height=\"480\"", xaml[0]);
                Assert.Contains("Width=\"1024\" Height=\"600\"", xaml[1]);
                Assert.Contains("Device=\"Widget\"", xaml[2]);
                foreach (var syn in added) { Sketch.Select(n => n.Tag == syn); Sketch.Click("m_mnuSupervisionRemoveSynoptic_Click"); }
            });
        }
    }
}
