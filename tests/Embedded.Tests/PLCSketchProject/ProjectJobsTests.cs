using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using RalroVio.Controls;
using Embedded.Tests.PLCSketchDevice;
using Xunit;

namespace Embedded.Tests.PLCSketchProject
{
    // The project, controller, program and tool jobs of the main window, each picked from its menu
    // (the MainForm handler) with the explorer node selected that the menu belongs to.
    [Collection("Sketch")]
    public class ProjectJobsTests
    {
        static Project project;

        // File > New project: the dialog takes a name and a folder; the project is shown and saved.
        // The jobs share the one project made (a second switch of project under Xvfb is not steady).
        internal static Project NewProject()
        {
            if (project != null) return project;
            string name = "Impianto";
            Sketch.Answer(f =>
            {
                Sketch.Get<TextBox>(f, "txtName").Text = name;
                Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root;
                Sketch.Ok(f);
            });
            Sketch.Click("m_mnuNewProject_Click");
            return project = Sketch.Form.Project;
        }

        // Project > Add PLC with the project node selected: family, model, name (the code the dialog offers).
        internal static PLC AddPLC(string family, string model, string name)
        {
            Sketch.Select(n => n.Parent == null);
            Sketch.Answer(f =>
            {
                Sketch.Get<ComboBox>(f, "cmbFamily").SelectedItem = family;
                if (model != null) Sketch.Get<ComboBox>(f, "cmbType").SelectedItem = model;
                Sketch.Get<TextBox>(f, "txtName").Text = name;
                Sketch.Ok(f);
            });
            Sketch.Click("m_mnuAddPLC_Click");
            return Sketch.Form.Project.PLCs.Cast<PLC>().Single(p => p.Name == name);
        }

        static PLCNode SelectPLC(string name)
        {
            return (PLCNode)Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag.Name == name);
        }

        [Fact]
        public void CreateProject()
        {
            Project p = Sketch.Run(() => NewProject());
            Assert.Equal("Impianto", p.Name);
            Assert.True(File.Exists(Path.Combine(Sketch.Root, "Impianto", "Impianto.prj")));
            Assert.True(Directory.Exists(Path.Combine(Sketch.Root, "Impianto", "Supervision")));
        }

        static Control Button(Form f, string text)
        {
            return Sketch.Controls(f).First(c => c.Text == text && (c is Button || c is global::RalroVio.Controls.exButton));
        }

        // Project > Add PLC for each family the dialog offers (its first model): each gets its folder and
        // configuration file and a node; the first one is the master.
        [Fact]
        public void AddPLCOfEachFamily()
        {
            Sketch.Run(() =>
            {
                NewProject();
                int count = Sketch.Form.Project.PLCs.Count;
                foreach (string family in new[] { "DDCCompact", "DDCWce", "PLC", "StandAlonePLC" })
                {
                    PLC plc = AddPLC(family, null, "C" + family);
                    Assert.True(File.Exists(plc.ConfigurationFilePath), family);
                    Assert.True(plc.GetType().Name == family || plc.GetType().BaseType.Name == family, family);
                    SelectPLC(plc.Name);
                }
                Assert.Equal(count + 4, Sketch.Form.Project.PLCs.Count);
                Assert.Single(Sketch.Form.Project.PLCs.Cast<PLC>(), p => p.Master);
            });
        }

        // Import PLC: a Plc.cfg comes in under a free name and code, its folder copied.
        [Fact]
        public void ImportPLC()
        {
            Sketch.Run(() =>
            {
                string from = NewProject().Path;
                PLC first = AddPLC("PLC", "PLC", "Caldaia");
                Sketch.Answer(f => Sketch.Open(f, first.ConfigurationFilePath.Replace('\\', '/')));
                Sketch.Click("m_mnuImportPLC_Click");
                PLC plc = Sketch.Form.Project.PLCs.Cast<PLC>().Single(p => p.Name == "Caldaia_1");
                Assert.NotEqual(first.Code, plc.Code);
                Assert.True(File.Exists(plc.ConfigurationFilePath));
                Assert.Contains(Sketch.All(Sketch.Explorer.Nodes), n => n is PLCNode && ((PLCNode)n).Tag == plc);
            });
        }

        // Duplicate (a new name and code in the PLC dialog), set the copy as master, delete the first.
        [Fact]
        public void DuplicateSetMasterAndDeletePLC()
        {
            Sketch.Run(() =>
            {
                NewProject();
                PLC first = AddPLC("PLC", "PLC", "Pompa");
                SelectPLC("Pompa");
                Sketch.Form.CurrentPLC = first;
                int code = Sketch.Form.Project.PLCs.Cast<PLC>().Max(p => p.Code) + 1;
                Sketch.Answer(f =>
                {
                    Sketch.Get<Control>(f, "txtName").Text = "Pompa2";
                    Sketch.Get<Control>(f, "txtCode").Text = code.ToString();
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuPLCDuplicate_Click");
                PLC copy = Sketch.Form.Project.PLCs.Cast<PLC>().Single(p => p.Name == "Pompa2");
                Assert.Equal(code, copy.Code);
                Assert.True(File.Exists(copy.ConfigurationFilePath));

                SelectPLC("Pompa2");
                Sketch.Form.CurrentPLC = copy;
                Sketch.Click("m_mnuPLCSetMaster_Click");
                Assert.True(copy.Master && !first.Master);
                Assert.Equal(code, Sketch.Form.Project.CompilerSettings.MasterPLCCode);

                SelectPLC("Pompa");
                Sketch.Form.CurrentPLC = first;
                Sketch.Click("m_mnuPLCDelete_Click");
                Assert.DoesNotContain(first, Sketch.Form.Project.PLCs.Cast<PLC>());
                Assert.False(Directory.Exists(first.Path));
            });
        }

        // Compiler settings (an option checked), a compile, its scheduling results and the
        // configuration buffer it wrote, shown in MemoryAreas.
        [Fact]
        public void CompilerSettingsSchedulingAndMemoryAreas()
        {
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Compilato");
                SelectPLC("Compilato");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(f => { Sketch.Controls(f).OfType<CheckBox>().First().Checked = true; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCCompilerSettings_Click");
                Assert.Contains("%PackedFull", plc.CompilerSettings);
                Sketch.Click("m_mnuPLCCompile_Click");
                int rows = -1;
                Sketch.Answer(f => { rows = Sketch.Get<ListView>(f, "lswTasks").Items.Count; f.Close(); });
                Sketch.Click("m_mnuSchedulingResult_Click");
                Assert.Equal(plc.Scheduling.Count, rows);
                string dump = null;
                Sketch.Answer(f => { dump = Sketch.Controls(f).OfType<TabPage>().Single(p => p.Text == plc.ToString()).Controls[0].Text; f.Close(); });
                Sketch.Click("m_mnuResultsConfigurationBuffer_Click");
                Assert.NotEmpty(dump);
            });
        }

        // A copy cast on a sheet between moves: a variable into the first move, its Y into the cast's
        // X, the cast's Y into two more moves (the second on a branch of the wire). Compiled, both
        // take the first move's output.
        [Fact]
        public void CopyCastGivesItsAddressToEveryPinItFeeds()
        {
            PromoBlock source = PromoBlock.CreateForLibrary();
            PromoBlock[] moves = { PromoBlock.CreateForLibrary(), PromoBlock.CreateForLibrary() };
            string[] errors = null;
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Copia");
                SelectPLC("Copia");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                FBD fbd = PinTypeNamesTests.Sheet((UIFBDProgram)Sketch.Form.ActiveMdiChild);
                var cast = new CastBlock { Name = "Copy", Location = new Point(360, 90) };
                cast.Pins = new System.Collections.ArrayList { new Pin("X", Pin.Types.BYTE, false, 0, 0), new Pin("Y", Pin.Types.BYTE, true, 0, 2) };
                fbd.Diagram.AddBlock(cast);
                source.Type = PromoterBlock.Types.MOVE_8u_8u;
                source.Location = new Point(180, 72);
                fbd.Diagram.AddBlock(source);
                for (int i = 0; i < moves.Length; i++)
                {
                    moves[i].Type = PromoterBlock.Types.MOVE_8u_8u;
                    moves[i].Location = new Point(540, 72 + 180 * i);
                    fbd.Diagram.AddBlock(moves[i]);
                }
                Variable level = PinTypeNamesTests.AddVariable(plc, "Level", (int)Pin.Types.BYTE);
                PinTypeNamesTests.Wire(fbd, PinTypeNamesTests.Put(fbd.Diagram, level, true, 0, 90).GetPin("Y"), source.GetPin("X"));
                PinTypeNamesTests.Wire(fbd, source.GetPin("Y"), cast.XPin);
                PinTypeNamesTests.Wire(fbd, cast.YPin, moves[0].GetPin("X"));
                // A branch drawn from the middle of that wire to the second move.
                Point[] wire = cast.YPin.Connection.Wire;
                fbd.Operation = FBD.Operations.Connect;
                Point to = wire.First(w => w != wire[0]);
                PinTypeNamesTests.Click(fbd, new Point((wire[0].X + to.X) / 18 * 9, (wire[0].Y + to.Y) / 18 * 9));
                Pin x1 = moves[1].GetPin("X");
                PinTypeNamesTests.Click(fbd, new Point(x1.Rectangle.X + 9, x1.Rectangle.Y + 9));
                fbd.Operation = FBD.Operations.Move;
                Sketch.Click("m_mnuPLCCompile_Click");
                errors = App.Errors.Cast<Error>().Select(e => e.Description).Where(e => !e.Contains("CONFIGURATIONBUFFERVERSIONS")).ToArray();
            });
            Assert.Empty(errors);
            string y = source.GetPin("Y").Address;
            Assert.NotEqual("", y);
            Assert.Equal(new[] { y, y }, moves.Select(m => m.GetPin("X").Address).ToArray());
        }

        // The unsigned-short split of the library fed straight from a variable, its L and H into two
        // moves: compiled without a conflict, the moves take the variable's two bytes.
        [Fact]
        public void SplitFedFromAVariableGivesItsBytesToThePinsItFeeds()
        {
            PromoBlock[] moves = { PromoBlock.CreateForLibrary(), PromoBlock.CreateForLibrary() };
            var split = new CastBlock(CastBlock.CastFunctions.SPLIT) { Name = "Split?", Location = new Point(180, 90) };
            split.Pins = new System.Collections.ArrayList { new Pin("X", Pin.Types.WORD, false, 0, 0), new Pin("L", Pin.Types.BYTE, true, 0, 2), new Pin("H", Pin.Types.BYTE, true, 1, 2) };
            Variable word = null;
            string[] errors = null;
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Divisa");
                SelectPLC("Divisa");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                FBD fbd = PinTypeNamesTests.Sheet((UIFBDProgram)Sketch.Form.ActiveMdiChild);
                fbd.Diagram.AddBlock(split);
                for (int i = 0; i < moves.Length; i++)
                {
                    moves[i].Type = PromoterBlock.Types.MOVE_8u_8u;
                    moves[i].Location = new Point(360, 72 + 180 * i);
                    fbd.Diagram.AddBlock(moves[i]);
                }
                word = PinTypeNamesTests.AddVariable(plc, "Word", (int)Pin.Types.WORD);
                PinTypeNamesTests.Wire(fbd, PinTypeNamesTests.Put(fbd.Diagram, word, true, 0, 90).GetPin("Y"), split.XPin);
                PinTypeNamesTests.Wire(fbd, split.GetPin("L"), moves[0].GetPin("X"));
                PinTypeNamesTests.Wire(fbd, split.GetPin("H"), moves[1].GetPin("X"));
                Sketch.Click("m_mnuPLCCompile_Click");
                errors = App.Errors.Cast<Error>().Select(e => e.Description).Where(e => !e.Contains("CONFIGURATIONBUFFERVERSIONS")).ToArray();
            });
            Assert.Empty(errors);
            Assert.Equal(new[] { split.GetPin("L").Address, split.GetPin("H").Address }, moves.Select(m => m.GetPin("X").Address).ToArray());
            Assert.Equal(word.Address, split.GetPin("L").Address);
        }

        // A copy cast fed straight from a variable, its Y into a move: compiled without a conflict, the
        // move reads the variable.
        [Fact]
        public void CopyCastFedFromAVariableGivesItsAddressToThePinItFeeds()
        {
            PromoBlock move = PromoBlock.CreateForLibrary();
            var cast = new CastBlock { Name = "Copy", Location = new Point(180, 90) };
            cast.Pins = new System.Collections.ArrayList { new Pin("X", Pin.Types.BYTE, false, 0, 0), new Pin("Y", Pin.Types.BYTE, true, 0, 2) };
            Variable level = null;
            string[] errors = null;
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Copiata");
                SelectPLC("Copiata");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                FBD fbd = PinTypeNamesTests.Sheet((UIFBDProgram)Sketch.Form.ActiveMdiChild);
                fbd.Diagram.AddBlock(cast);
                move.Type = PromoterBlock.Types.MOVE_8u_8u;
                move.Location = new Point(360, 72);
                fbd.Diagram.AddBlock(move);
                level = PinTypeNamesTests.AddVariable(plc, "Level", (int)Pin.Types.BYTE);
                PinTypeNamesTests.Wire(fbd, PinTypeNamesTests.Put(fbd.Diagram, level, true, 0, 90).GetPin("Y"), cast.XPin);
                PinTypeNamesTests.Wire(fbd, cast.YPin, move.GetPin("X"));
                Sketch.Click("m_mnuPLCCompile_Click");
                errors = App.Errors.Cast<Error>().Select(e => e.Description).Where(e => !e.Contains("CONFIGURATIONBUFFERVERSIONS")).ToArray();
            });
            Assert.Empty(errors);
            Assert.Equal(level.Address, move.GetPin("X").Address);
        }

        // A program added, renamed, excluded, imported back from its file, opened and deleted.
        [Fact]
        public void ProgramJobs()
        {
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Programmi");
                PLCNode node = SelectPLC("Programmi");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Luci"; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCAddProgram_Click");
                Assert.True(File.Exists(Path.Combine(plc.Path, "Luci.prg")));
                Assert.Contains(Sketch.Form.MdiChildren, c => c is UIFBDProgram && ((UIFBDProgram)c).Program.Name == "Luci");

                Func<string, TreeNode> program = name => Sketch.Select(n => n is ProgramNode && n.Text == name && ((ProgramNode)n).Tag.PLC == plc);
                program("Luci");
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Ventole"; Sketch.Ok(f); });
                Sketch.Click("m_mnuProgramRename_Click");
                Assert.True(File.Exists(Path.Combine(plc.Path, "Ventole.prg")) && !File.Exists(Path.Combine(plc.Path, "Luci.prg")));
                Assert.Equal(new[] { "Ventole" }, plc.ProgramsFile.Cast<string>());

                program("Ventole");
                Sketch.Click("m_mnuProgramExclude_Click");
                Assert.Empty(plc.ProgramsFile);
                Assert.True(File.Exists(Path.Combine(plc.Path, "Ventole.prg")));

                Sketch.Explorer.SelectedNode = node.ProgramsNode;
                Sketch.Answer(f => Sketch.Open(f, Path.Combine(plc.Path, "Ventole.prg").Replace('\\', '/')));
                Sketch.Click("m_mnuPLCImportProgram_Click");
                Assert.Equal(new[] { "Ventole" }, plc.ProgramsFile.Cast<string>());

                foreach (Form c in Sketch.Form.MdiChildren) ((UIFBDProgram)c).CloseAnyway();
                program("Ventole");
                Sketch.Click("trwExplorer_DoubleClick");
                Assert.Contains(Sketch.Form.MdiChildren, c => c is UIFBDProgram && ((UIFBDProgram)c).Program.Name == "Ventole");

                program("Ventole");
                Sketch.Click("m_mnuProgramDelete_Click");
                Assert.Empty(plc.ProgramsFile);
                Assert.False(File.Exists(Path.Combine(plc.Path, "Ventole.prg")));
                Assert.Empty(Sketch.Form.MdiChildren.OfType<UIFBDProgram>());
            });
        }

        // A variable added in the variables window (PLC, project and program ones), an alarm's text
        // changed, a structure with a field.
        [Fact]
        public void VariablesAlarmsAndStructures()
        {
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Variabili");
                SelectPLC("Variabili");
                Sketch.Form.CurrentPLC = plc;
                Action<string> add = name => Sketch.Answer(f =>
                {
                    Sketch.Click(Sketch.Get<Control>(f, "btnAdd"));
                    Sketch.Click(Sketch.Get<Control>(f, "btnClose"));
                }, f =>
                {
                    Sketch.Get<Control>(f, "txtName").Text = name;
                    Control source = Sketch.Get<Control>(f, "cmbAccess");
                    if (name == "Comune") source.GetType().GetProperty("SelectedItem").SetValue(source, plc.Code, null);
                    Sketch.Ok(f);
                });
                add("Setpoint");
                Sketch.Click("m_mnuPLCGlobalVariables_Click");
                Assert.Contains(plc.Variables.Cast<Variable>(), v => v.Name == "Setpoint" && v.Reference != -1);

                add("Comune");
                Sketch.Click("m_mnuGlobalVariables_Click");
                Assert.Contains(Sketch.Form.Project.SharedVariables.Variables.Cast<Variable>(), v => v.Name == "Comune");

                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Luci"; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCAddProgram_Click");
                add("Locale");
                Sketch.Click("m_mnuPLCLocalProgramVariables_Click");
                Assert.Contains(((UIFBDProgram)Sketch.Form.ActiveMdiChild).Program.Variables.Cast<Variable>(), v => v.Name == "Locale");

                AlarmVariable alarm = plc.Variables.OfType<AlarmVariable>().First();
                Sketch.Answer(f =>
                {
                    ListView list = Sketch.Get<ListView>(f, "lswVariables");
                    list.Items.Cast<ListViewItem>().First(i => i.Tag == alarm).Selected = true;
                    Sketch.Click(Sketch.Get<Control>(f, "btnModify"));
                    Sketch.Click(Sketch.Get<Control>(f, "btnClose"));
                }, f => { Sketch.Get<TextBox>(f, "txtRemark").Text = "Pompa in blocco"; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCAlarms_Click");
                Assert.Equal("Pompa in blocco", alarm.Remark);

                Sketch.Answer(f =>
                {
                    Sketch.Click(Button(f, "Nuova"));
                    Sketch.Get<TextBox>(f, "txtName").Text = "Portata";
                    Sketch.Click(Button(f, "Aggiungi campo"));
                    Sketch.Click(Button(f, "Chiudi"));
                }, Sketch.Ok);
                Sketch.Click("m_mnuStructures_Click");
                StructType s = Sketch.Form.Project.Structures.Cast<StructType>().Single();
                Assert.Equal("Portata", s.Atoms.Cast<Atom>().Single().Name);
            });
        }

        // Project properties (the client) and areas (one added).
        [Fact]
        public void ProjectPropertiesAndAreas()
        {
            Sketch.Run(() =>
            {
                Project p = NewProject();
                Sketch.Answer(f => { Sketch.Controls(f).OfType<TextBox>().ElementAt(3).Text = "Ospedale"; Sketch.Ok(f); });
                Sketch.Click("m_mnuProjectProperties_Click");
                Assert.Equal("Ospedale", p.Client);

                Sketch.Answer(f => { Sketch.Click(Button(f, "Aggiungi")); Sketch.Ok(f); }, Sketch.Ok);
                Sketch.Click("m_mnuProjectAreas_Click");
                Assert.Single(p.AreasConfiguration.Areas);
            });
        }

        // Supervision > Add user, then its properties.
        [Fact]
        public void Users()
        {
            Sketch.Run(() =>
            {
                Project p = NewProject();
                Sketch.Click("m_mnuSupervisionAddUser_Click");
                Sketch.Answer(f => { Sketch.Controls(f).OfType<TextBox>().ElementAt(1).Text = "mrossi"; Sketch.Ok(f); });
                Sketch.Click("m_mnuUserProperty_Click");
                Assert.Equal("mrossi", p.WPFProject.UserConfiguration.Users.Cast<Scada.Server.Security.User>().Last().UserName);
                Assert.Equal("mrossi", Sketch.Explorer.SelectedNode.ToolTipText);
            });
        }

        // Tools > Sensors: a table created with two points, then edited from the sensors list.
        [Fact]
        public void SensorTables()
        {
            string name = "Sonda" + Guid.NewGuid().ToString("N").Substring(0, 6);
            Sketch.Run(() =>
            {
                Action<Form, string, string> set = (f, field, value) =>
                    ((DataGridView)f.Controls[0]).Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == field).Cells[1].Value = value;
                Sketch.Answer(f =>
                {
                    set(f, "Name", name);
                    DataGridView points = (DataGridView)f.Controls[1];
                    points.Rows.Add("0", "-50");
                    points.Rows.Add("10", "150");
                    Sketch.Press(f, DialogResult.OK);
                });
                Sketch.Click("m_mnuToolsEUCreate_Click");
                App.LoadEUs();
                EU eu = App.EUs.Cast<EU>().Single(u => u.Name == name);
                Assert.Equal(2, eu.Points.Count);

                Sketch.Answer(f =>
                {
                    Sketch.Get<ListView>(f, "lswSensors").Items.Cast<ListViewItem>().Single(i => i.Text == name).Selected = true;
                    Sketch.Click(Sketch.Get<Control>(f, "btnModify"));
                    f.Close();
                }, f => { set(f, "Name", name + "b"); Sketch.Press(f, DialogResult.OK); });
                Sketch.Click("m_mnuToolsEULoad_Click");
                Assert.Contains(App.EUs.Cast<EU>(), u => u.Name == name + "b" && u.Points.Count == 2);
                Assert.DoesNotContain(App.EUs.Cast<EU>(), u => u.Name == name);
                // The table is shared by every project: left behind, its range would rule the setpoint dialogs.
                File.Delete(App.GetDocumentsPath() + "\\" + App.EU_PATH + "\\" + name + "b.sen");
                App.LoadEUs();
            });
        }

        // The sensor table "Ohmetro 0-1600 ohm" on an R1600 input: the count that input gives for
        // 1000 ohm reads 1000 ohm (it read about 1062).
        [Fact]
        public void OhmmeterReadsTheResistanceOfItsInput()
        {
            EU eu = Sketch.Run(() => { App.LoadEUs(); return App.EUs.Cast<EU>().Single(u => u.Name == "Ohmetro 0-1600 ohm"); });
            var parser = new global::LorleLor.Math.DoubleParser();
            parser.AddVariable("Me", 1000);
            double count = parser.Evaluate(EU.GetXInvFormula(ADCSetting.ADCChannelType.INPUT_R1600));
            parser = new global::LorleLor.Math.DoubleParser();
            parser.AddVariable("Me", count);
            Assert.Equal(1000, parser.Evaluate(eu.FormulaX), 1);
        }

        // Tools > Factory: the advanced login refuses a wrong password; the tools stay closed.
        [Fact]
        public void FactoryToolsRefuseAWrongLogin()
        {
            Sketch.Run(() =>
            {
                NewProject();
                SelectPLC(AddPLC("PLC", "PLC", "Fabbrica").Name);
                Sketch.Answer(f => { Sketch.Get<Control>(f, "txtUserName").Text = "admin"; Sketch.Get<Control>(f, "txtPassword").Text = "admin"; Sketch.Press(f, DialogResult.OK); });
                Sketch.Click("m_mnuFactory_Click");
                Assert.Contains(Sketch.Seen, s => s.StartsWith("Login"));
                Assert.DoesNotContain(Sketch.Seen, s => s.StartsWith("UIFactoryTools"));
            });
        }

        // A touch panel added under the panels node, then its name and address changed.
        [Fact]
        public void TouchPanelProperties()
        {
            Sketch.Run(() =>
            {
                Project p = NewProject();
                Sketch.Select(n => n is PanelsNode);
                Sketch.Click("m_mnuPanelAddTouch_Click");
                Sketch.Answer(f =>
                {
                    foreach (DataGridViewRow r in ((DataGridView)f.Controls[0]).Rows)
                        if ((string)r.Cells[0].Value == "Name") r.Cells[1].Value = "Ingresso";
                        else if ((string)r.Cells[0].Value == "IP") r.Cells[1].Value = "10.0.0.7";
                    Sketch.Press(f, DialogResult.OK);
                });
                Sketch.Click("m_mnuPanelTouchProperties_Click");
                Assert.Equal("Ingresso", p.TouchPanels.Panels.Cast<OperatorTouchPanel>().Single().Name);
                Assert.Equal("Ingresso (10.0.0.7)", Sketch.Explorer.SelectedNode.Text);
            });
        }

        // Global variables > add, the source controller picked in the dialog: that controller's file keeps
        // the shared variable's allocation.
        [Fact]
        public void SharedVariableAllocationIsSavedWithItsController()
        {
            Sketch.Run(() =>
            {
                NewProject();
                PLC plc = AddPLC("PLC", "PLC", "Sorgente");
                SelectPLC("Sorgente");
                Sketch.Form.CurrentPLC = plc;
                Sketch.Answer(f =>
                {
                    Sketch.Click(Sketch.Get<Control>(f, "btnAdd"));
                    Sketch.Click(Sketch.Get<Control>(f, "btnClose"));
                }, f =>
                {
                    Sketch.Get<Control>(f, "txtName").Text = "Scambio";
                    Control source = Sketch.Get<Control>(f, "cmbAccess");
                    source.GetType().GetProperty("SelectedItem").SetValue(source, plc.Code, null);
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuGlobalVariables_Click");
                PLC saved;
                PLC.Load(plc.ConfigurationFilePath, out saved);
                Assert.NotEqual(0, plc.SVArea.UsedSpace());
                Assert.Equal(plc.SVArea.UsedSpace(), saved.SVArea.UsedSpace());
            });
        }
    }
}
