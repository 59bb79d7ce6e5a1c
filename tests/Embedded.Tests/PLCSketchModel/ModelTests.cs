using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using PLCSketch;
using RalroVio.Controls;
using Xunit;

namespace Embedded.Tests.PLCSketchModel
{
    // The model of 006 (controllers, boards, blocks, compiler, library) driven as the main window
    // drives it: App's output and activity views set, a project folder, PLCs added as
    // m_mnuAddPLC_Click adds them, programs as m_mnuPLCAddProgram_Click. Paths are joined with '\'
    // in the code: the runs set MONO_IOMAP=all, as .ci/run does.
    public class ModelTests : IDisposable
    {
        readonly string m_dir;

        public ModelTests()
        {
            App.OutputWindow = new TextBox();
            App.Activities = new ListView();
            App.SetProgressBar(new ToolStripProgressBar(), new ToolStripStatusLabel());
            App.Clear(false);
            m_dir = Path.Combine(Path.GetTempPath(), "plcsketch-" + Guid.NewGuid().ToString("N"));
        }

        public void Dispose()
        {
            try { Directory.Delete(m_dir, true); } catch { }
        }

        Project NewProject(params PLC[] plcs)
        {
            Project project = new Project();
            project.Name = "Impianto";
            project.Path = m_dir;
            App.CurrentProject = project;
            project.CreateDirectory();
            byte code = 1;
            foreach (PLC plc in plcs)
            {
                plc.Project = project;
                plc.Name = "PLC" + code;
                plc.Code = code++;
                project.PLCs.Add(plc);
                plc.Settings.Kernel.Code = plc.Code;
                plc.Save();
                Hashtable map;
                new Compiler().ReadLinkerFile(plc, out map);
                plc.ReadMemoryAllocationLimits(ref map);
                plc.Save();
            }
            return project;
        }

        static FBDProgram AddProgram(PLC plc, string name, params Block[] blocks)
        {
            FBDProgram prg = new FBDProgram();
            prg.PLC = plc;
            prg.Name = name;
            plc.AddProgram(prg);
            Diagram diagram = new Diagram(prg);
            prg.Diagrams.Add(diagram);
            foreach (Block b in blocks) diagram.AddBlock(b);
            prg.Save();
            return prg;
        }

        [Fact]
        public void EachFamilyAllocatesAndFreesVariables()
        {
            foreach (PLC plc in new PLC[] { new PLC(), new PLC_IO44(), new DDCCompact(), new DDCWce() })
            {
                MemoryVariable a = new MemoryVariable { Name = "A", Type = Pin.Types.Int16, MemoryType = Variable.MemoryTypes.VOLATILE };
                MemoryVariable b = new MemoryVariable { Name = "B", Type = Pin.Types.Int16, MemoryType = Variable.MemoryTypes.VOLATILE };
                plc.Allocate(a);
                plc.Allocate(b);
                Assert.Equal("VV.0", a.Address);
                Assert.Equal("VV.2", b.Address);
                plc.Deallocate(a, Pin.Types.Int16);
                MemoryVariable c = new MemoryVariable { Name = "C", Type = Pin.Types.Int16, MemoryType = Variable.MemoryTypes.VOLATILE };
                plc.Allocate(c);
                Assert.Equal("VV.0", c.Address);
            }
        }

        // The HEX file read back as MainForm.WindowsAndRunStop reads it: address -> byte.
        static Hashtable ReadHex(string file)
        {
            Hashtable bytes = new Hashtable();
            global::LorleLor.Serialization.INHX32 hex = new global::LorleLor.Serialization.INHX32();
            Assert.True(hex.ReadFile(file), file);
            while (!hex.EndOfFile())
            {
                int address;
                byte[] buffer;
                hex.GetBuffer(out address, out buffer);
                for (int i = 0; i < buffer.Length; i++) bytes[address + i] = buffer[i];
            }
            return bytes;
        }

        static void AssertInHex(Hashtable hex, byte[] expected)
        {
            foreach (DictionaryEntry e in hex)
            {
                int a = (int)e.Key, i = 0;
                while (i < expected.Length && hex.ContainsKey(a + i) && (byte)hex[a + i] == expected[i]) i++;
                if (i == expected.Length) return;
            }
            Assert.True(false, "block configuration not in the HEX: " + BitConverter.ToString(expected));
        }

        static string Errors()
        {
            string s = "";
            foreach (Error e in App.Errors) s += e.Description + " | ";
            return s;
        }

        // The compiled buffers carry a version stamp parsed from Application.ProductVersion, which
        // reads the entry assembly: under the xunit console that is xunit's ("2.9.3+...", no number).
        // The job runs in a domain whose entry assembly is a plain exe (version 0.0.0.0, as
        // PLCSketch.exe's).
        static void InOwnDomain(CrossAppDomainDelegate job)
        {
            string bin = Path.GetDirectoryName(typeof(ModelTests).Assembly.Location);
            string entry = Path.Combine(Path.GetTempPath(), "plcsketch-entry-" + Guid.NewGuid().ToString("N") + ".exe");
            new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
                new System.CodeDom.Compiler.CompilerParameters { GenerateExecutable = true, OutputAssembly = entry },
                "class Entry { static void Main() { } }");
            AppDomain domain = AppDomain.CreateDomain("PLCSketch", null, new AppDomainSetup { ApplicationBase = bin });
            try
            {
                domain.ExecuteAssembly(entry);
                domain.DoCallBack(job);
                string failure = (string)domain.GetData("failure");
                Assert.True(failure == "", failure);
            }
            finally
            {
                AppDomain.Unload(domain);
                File.Delete(entry);
            }
        }

        // Compiles a project whose PLC runs one program with the block (its wiring pins hidden, so
        // they take constants) and checks the HEX files (a DDC Compact's field data goes to its
        // boards' buffers, no Field file), the block's configuration in the program file, and the
        // 1234 (D2 04) a timer's internal setpoint puts at byte spAt of it.
        static void Rebuild(PLC plc, CodeBlock block, int spAt, Action<PLC> more = null, Action<PLC> first = null, int errors = 0)
        {
            string failure = "";
            ModelTests t = new ModelTests();
            try
            {
                t.NewProject(plc);
                if (first != null) first(plc);
                foreach (Pin p in block.Pins) if (p.HaveToConnect) p.Hide = true;
                AddProgram(plc, "Main", block);
                float progress = 0;
                new Compiler().RebuildPLC(plc, ref progress, 100);
                if (App.Errors.Count != errors) failure = Errors();
                if (errors > 0) return;
                foreach (string file in new[] { plc.ConfigurationHEXFilePath, plc.ProgramsHEXFilePath, plc.SetpointsHEXFilePath, plc is DDCCompact ? plc.ProgramsHEXFilePath : plc.FieldHEXFilePath })
                    if (!File.Exists(file)) failure += "missing " + file;
                if (failure == "")
                {
                    // The compiler saves the program again with its blocks' buffers filled.
                    FBDProgram compiled = FBDProgram.Load(global::PLCSketch.Program.GetFileName(plc, "Main"));
                    CodeBlock cb = (CodeBlock)((Diagram)compiled.Diagrams[0]).Blocks[0];
                    AssertInHex(ReadHex(plc.ProgramsHEXFilePath), cb.PrimitiveModule.ConfigurationBuffer);
                    if (spAt >= 0)
                        Assert.Equal(new byte[] { 0xD2, 0x04 }, new[] { cb.PrimitiveModule.ConfigurationBuffer[spAt], cb.PrimitiveModule.ConfigurationBuffer[spAt + 1] });
                    if (more != null) more(plc);
                }
            }
            catch (Exception e) { failure += e.ToString(); }
            finally
            {
                t.Dispose();
                AppDomain.CurrentDomain.SetData("failure", failure);
            }
        }

        static void RebuildModulo()
        {
            TimerBlock timer = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
            timer.Setpoint = 1234;
            Rebuild(new PLC(), timer, 14);
        }

        static void RebuildDDCCompact()
        {
            TimerBlockC timer = TimerBlockC.CreateForLibrary(TimerBlockC.TimerTypes.Type01);
            timer.Setpoint = 1234;
            Rebuild(new CPUC_IO44(), timer, 5);
        }

        // A stand-alone CPU takes its core block (code, selector) in the board EEPROM image at
        // COREEEPROMBUFFER_ADDRESS, with its CRC16.
        static void RebuildStandAlone()
        {
            TimerBlock timer = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
            timer.Setpoint = 1234;
            Rebuild(new PLC_IO44(), timer, 14, plc =>
            {
                StandAlonePLC sa = (StandAlonePLC)plc;
                Hashtable configuration = ReadHex(plc.ConfigurationHEXFilePath);
                Assert.Equal(plc.Code, (byte)configuration[sa.COREEEPROMBUFFER_ADDRESS + sa.COREEEPROMBUFFER_CODEOFFSET]);
                byte[] core = new byte[sa.COREEEPROMBUFFER_LEN];
                for (int i = 0; i < core.Length; i++) core[i] = (byte)configuration[sa.COREEEPROMBUFFER_ADDRESS + i];
                Assert.Equal(global::LorleLor.Protocols.Modbus.CRC16(core, core.Length - 2), BitConverter.ToUInt16(core, core.Length - 2));
            });
        }

        // The compiler loads FBD programs only: a C program before it is reported and skipped, and
        // the FBD program after it still reads its own type (one error, not two; with errors no
        // HEX file is written).
        static void RebuildAfterACProgram()
        {
            TimerBlock timer = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
            timer.Setpoint = 1234;
            Rebuild(new PLC(), timer, 14, null, plc =>
            {
                CProgram c = new CProgram();
                c.Name = "Legacy";
                plc.AddProgram(c);
            }, 1);
        }

        static void RebuildDDCWce()
        {
            Rebuild(new DDCWce(), AddBlockWce.CreateForLibrary(), -1);
        }

        // A block with a sub-diagram has it scheduled after itself (an empty one adds nothing).
        static void RebuildWithASubDiagram()
        {
            TimerBlock timer = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
            timer.Setpoint = 1234;
            timer.SubDiagram = new Diagram();
            Rebuild(new PLC(), timer, 14);
        }

        [Fact]
        public void ModuloProjectCompilesATimerIntoItsHexFiles()
        {
            InOwnDomain(RebuildModulo);
        }

        [Fact]
        public void DDCCompactProjectCompilesATimerIntoItsHexFiles()
        {
            InOwnDomain(RebuildDDCCompact);
        }

        [Fact]
        public void StandAloneProjectCompilesATimerIntoItsHexFiles()
        {
            InOwnDomain(RebuildStandAlone);
        }

        [Fact]
        public void FBDProgramAfterACProgramStillCompiles()
        {
            InOwnDomain(RebuildAfterACProgram);
        }

        [Fact]
        public void DDCWceProjectCompilesAnAdderIntoItsHexFiles()
        {
            InOwnDomain(RebuildDDCWce);
        }

        [Fact]
        public void BlockWithASubDiagramCompiles()
        {
            InOwnDomain(RebuildWithASubDiagram);
        }

        // The rules the variable areas rest on: first fit (a freed block or bit is taken again,
        // a block fits only a gap as long as it), and a full area refuses.
        [Fact]
        public void AllocatorsReuseFreedSpaceAndRefuseWhenFull()
        {
            DynamicAllocator bytes = new DynamicAllocator();
            bytes.MaxLength = 8;
            int at, a, b, c, d;
            Assert.True(bytes.Allocate(2, out at, out a));
            Assert.True(bytes.Allocate(4, out at, out b));
            Assert.Equal(2, at);
            Assert.True(bytes.Allocate(2, out at, out c));
            Assert.False(bytes.Allocate(1, out at, out d));
            bytes.Deallocate(b);
            Assert.True(bytes.Allocate(3, out at, out d));
            Assert.Equal(2, at);
            bytes.Deallocate(a);
            Assert.False(bytes.Allocate(3, out at, out a));
            Assert.True(bytes.Allocate(2, out at, out a));
            Assert.Equal(0, at);

            DynamicBitAllocator bits = new DynamicBitAllocator();
            bits.MaxLength = 2;
            byte bit;
            int[] refs = new int[16];
            for (int i = 0; i < 16; i++)
            {
                Assert.True(bits.Allocate(out at, out bit, out refs[i]));
                Assert.Equal(i / 8, at);
                Assert.Equal(i % 8, bit);
            }
            Assert.False(bits.Allocate(out at, out bit, out a));
            bits.Deallocate(refs[10]);
            Assert.True(bits.Allocate(out at, out bit, out a));
            Assert.Equal(1, at);
            Assert.Equal(2, bit);
        }

        // A serial slave with the watchdog keeps WdtT2 in bytes 28-29, clear of the bit mask at 24.
        [Fact]
        public void SlaveWatchdogTimeKeepsTheBitNumber()
        {
            ComSlaveC slave = ComSlaveC.CreateForLibrary();
            slave.BitNumber = 5;
            slave.WdtT2 = 100;
            Assert.Equal(5, slave.BitNumber);
            Assert.Equal(100, BitConverter.ToUInt16(slave.PrimitiveModule.ConfigurationBuffer, 28));
        }

        // Adding a PLC writes its family's default Linker.lin and reads the memory map from it.
        [Fact]
        public void NewPLCGetsTheDefaultLinkerFileAndItsMemoryMap()
        {
            PLC modulo = new PLC(), compact = new CPUC_IO44(), wce = new DDCWce();
            NewProject(modulo, compact, wce);
            Assert.True(File.Exists(modulo.LinkerFilePath));
            Assert.Equal(0x18C00, modulo.CVArea.Address);
            Assert.Equal(0x3C0, compact.CVArea.Address);
            Assert.Equal(0x18C00, wce.CVArea.Address);
            Assert.Empty(App.Errors);
        }

        [Fact]
        public void StandAloneModelCarriesItsBoardAndCoreBuffer()
        {
            PLC_A202R10K plc = new PLC_A202R10K();
            NewProject(plc);
            plc.Code = 0x21;
            Assert.Equal(1, plc.Boards.Count);
            Assert.Equal(22, ((ADC)plc.Boards.ADCs[0]).SensorID);
            Assert.Equal(((ADC)plc.Boards.ADCs[1]).CompatibleHardwareType, ((ADCSetting)plc.Settings.ADCsSettings[1]).Type);
            Assert.Equal("EV.7.7", plc.GetVariableByName("EV.7.7").Name);
            byte[] core = plc.GetCoreBuffer();
            Assert.Equal(plc.COREEEPROMBUFFER_LEN, core.Length);
            Assert.Equal(0x21, core[plc.COREEEPROMBUFFER_CODEOFFSET]);
            Assert.Equal(plc.CVArea.Address, plc.CVAREA_ADDRESS);
        }

        [Fact]
        public void LibraryIsGeneratedAndItsBlocksLoad()
        {
            Directory.CreateDirectory(m_dir);
            Library.LibraryFolder = m_dir;
            try { Library.CreateLibrary(); }
            finally { Library.LibraryFolder = ""; }
            string root = Path.Combine(m_dir, "Libreria");
            foreach (string family in new[] { "StandAlone", "DDCWce", "DDCCompact" })
                Assert.NotEmpty(Directory.GetFiles(Path.Combine(root, family), "*.lib", SearchOption.AllDirectories));
            string[] libs = Directory.GetFiles(root, "*.lib", SearchOption.AllDirectories);
            Assert.True(libs.Length > 100, libs.Length.ToString());
            // Each file of the tree loads as MainForm.LoadLibrary loads it. The serializer finds the blocks'
            // classes in the entry assembly, which is PLCSketch.exe in the program and xunit's here:
            // the domain's type resolution stands in for it.
            ResolveEventHandler program = (sender, e) => typeof(PLC).Assembly;
            AppDomain.CurrentDomain.TypeResolve += program;
            try
            {
                string failed = "";
                foreach (string lib in libs)
                    try { if (Diagram.Load(lib).Blocks.Count == 0 && !lib.Contains("Moduli Utente")) failed += lib + " (empty); "; }
                    catch (Exception e) { failed += lib + ": " + e.Message + "; "; }
                Assert.True(failed == "", failed);
            }
            finally { AppDomain.CurrentDomain.TypeResolve -= program; }
        }

        // A curve whose raw X falls is turned round whole: each segment keeps its own line.
        [Fact]
        public void FallingCurveKeepsEachSegmentsLine()
        {
            EU eu = new EU { FormulaX = "Me", FormulaXInv = "Me", FormulaY = "Me", FormulaYInv = "Me", MinXValue = 20, MaxXValue = 100 };
            eu.AddRange(new double[] { 100, 50, 20 }, new double[] { 0, 10, 40 });
            double[] val, a, b;
            ushort min, max;
            eu.GetTable(out val, out a, out b, out min, out max);
            Assert.Equal(new double[] { 20, 50, 100 }, val);
            Assert.Equal(-1, a[0], 6);
            Assert.Equal(60, b[0], 6);
            Assert.Equal(-0.2, a[1], 6);
            Assert.Equal(20, b[1], 6);
        }

        // Project.Save writes the project and each PLC folder; Project.Load reads each Plc.cfg
        // back with PLC.Load (the serializer picks the concrete class) and the programs by name.
        // (Project.Load itself goes on to the WPF supervision project, which Mono can't load.)
        [Fact]
        public void ProjectSavesAndLoadsBack()
        {
            PLC plc = new PLC();
            DDCCompact ddc = new CPUC_IO44();
            Project project = NewProject(plc, ddc);
            AddProgram(plc, "Main", TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01));
            Project.Save(project);
            Assert.True(File.Exists(project.FileName));

            PLC first, second;
            PLC.Load(plc.ConfigurationFilePath, out first);
            PLC.Load(ddc.ConfigurationFilePath, out second);
            Assert.IsType<PLC>(first);
            Assert.IsType<CPUC_IO44>(second);
            Assert.Equal(new object[] { "Main" }, first.ProgramsFile.ToArray());
            Assert.Equal(plc.CVArea.Address, first.CVArea.Address);
            FBDProgram prg = FBDProgram.Load(global::PLCSketch.Program.GetFileName(plc, "Main"));
            Assert.IsType<TimerBlock>(((Diagram)prg.Diagrams[0]).Blocks[0]);
        }

        // A board's bus current is not saved in Plc.cfg: the boards loaded back draw what they drew
        // when they were added.
        [Fact]
        public void LoadedBoardsDrawTheBusCurrentTheyDrewWhenAdded()
        {
            PLC plc = new PLC();
            NewProject(plc);
            plc.Boards.Add(new MLA2O2(plc));
            plc.Boards.Add(new MLIO22MIX(plc));
            plc.Save();
            PLC loaded;
            PLC.Load(plc.ConfigurationFilePath, out loaded);
            Assert.Equal(2, loaded.Boards.Count);
            Assert.Equal(plc.LocalBusCurrentmA(), loaded.LocalBusCurrentmA());
        }

        // The RS485 records of the remote analog boards: each takes its outputs from the AO address
        // reached so far, as its inputs from the AI one, and leaves the next 8 higher.
        [Fact]
        public void RemoteAnalogBoardsMapTheirOutputsFromTheNextFreeAddress()
        {
            PLC plc = new PLC();
            int messages = 0;
            IOPointer io = new IOPointer { AIAddress = 0x200, AOAddress = 0x100 };
            byte[] dac = new BoardEXDAC4_901(plc).GetRS485Buffers(ref messages, ref io);
            byte[] aa = new BoardEXAA44_901(plc).GetRS485Buffers(ref messages, ref io);
            Assert.Equal(0x100, BitConverter.ToUInt16(dac, 7));
            Assert.Equal(0x200, BitConverter.ToUInt16(aa, 7));
            Assert.Equal(0x108, BitConverter.ToUInt16(aa, 17));
            Assert.Equal(0x110, io.AOAddress);
        }

        // A ROM constant's default is written whole into the constant area: the four bytes of an
        // Int32 and the eight of an Int64, also past 32 bits.
        [Fact]
        public void RomConstantsAreWrittenWhole()
        {
            byte[] rom = new byte[12];
            for (int i = 0; i < rom.Length; i++) rom[i] = 0xff;
            PLC plc = new PLC();
            plc.AllocateConstValue(new MemoryVariable { Name = "I", Type = Pin.Types.Int32, MemoryType = Variable.MemoryTypes.ROM, Address = "CV.0", DefaultValue = "1" }, ref rom);
            plc.AllocateConstValue(new MemoryVariable { Name = "L", Type = Pin.Types.Int64, MemoryType = Variable.MemoryTypes.ROM, Address = "CV.4", DefaultValue = "4294967296" }, ref rom);
            Assert.Equal(new byte[] { 1, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0 }, rom);
        }

        // A PID's Td counts derivative ticks of DerivateLoop+1 loops, as its setpoint dialogs
        // convert it: the Td formula's factor is the Ti one's (one loop) times DerivateLoop+1.
        [Fact]
        public void PIDTdIsScaledByTheDerivativeTicks()
        {
            PLC plc = new PLC();
            DDCWce wce = new DDCWce();
            NewProject(plc, wce);
            PIDBlock pid = PIDBlock.CreateForLibrary();
            PIDBlockWce pidWce = PIDBlockWce.CreateForLibrary();
            AddProgram(plc, "Main", pid);
            AddProgram(wce, "Main", pidWce);
            pid.DerivateLoop = 4;
            pidWce.DerivateLoop = 4;
            foreach (CodeBlock block in new CodeBlock[] { pid, pidWce })
            {
                double ti = 0, td = 0;
                foreach (global::PLCSketch.Property p in block.GetProperties())
                {
                    if (p.Name == "Ti") ti = double.Parse(p.Formula.Substring(3), System.Globalization.CultureInfo.InvariantCulture);
                    if (p.Name == "Td") td = double.Parse(p.Formula.Substring(3), System.Globalization.CultureInfo.InvariantCulture);
                }
                Assert.True(ti > 0, block.GetType().Name);
                Assert.Equal(ti * 5, td, 4);
            }
        }

        [Fact]
        public void HMITreeOfAPLCHoldsItsNodes()
        {
            PLC plc = new PLC();
            Project project = NewProject(plc);
            HMI hmi = new HMI();
            hmi.Organization = HMI.Organizations.PLC;
            project.GenerateHMIbyPLC(ref hmi);
            HMINodeGroup group = (HMINodeGroup)hmi.Root.Nodes[0];
            Assert.Contains(plc.Code.ToString("X2"), group.Name);
            Assert.True(Find(group, "ClockTime"), "no clock node");
        }

        // A panel linked to the project gets its tree at rebuild (UpdatePanelTrees); the user puts
        // nodes of it in the menu to download, which PanelCompiler lays out at the panel's node
        // addresses with their EUs.
        [Fact]
        public void OperatorPanelTreeBuildsAndCompiles()
        {
            Project project = NewProject(new PLC());
            OperatorPanel panel = new OperatorPanel();
            panel.LinkToProject = true;
            project.Panels.Add(panel);
            project.UpdatePanelTrees();
            Assert.NotEmpty(panel.Root.Nodes);
            foreach (BaseNode node in panel.Root.Nodes) panel.RootToDownload.AddNode((BaseNode)node.Clone());
            new PanelCompiler().Compile(panel);
            BaseNode first = (BaseNode)panel.RootToDownload.Nodes[0], second = (BaseNode)panel.RootToDownload.Nodes[1];
            Assert.Equal(0x0100, first.MyAddress);
            Assert.Equal(first.MyAddress + first.NodeLenToWrite, second.MyAddress);
        }

        // The panel string pool: each string once, each ending in its 0, for old and new panels.
        [Fact]
        public void PanelStringPoolKeepsItsTerminators()
        {
            StringAllocator pool = new StringAllocator();
            Assert.Equal(0, pool.AddString("Temp"));
            Assert.Equal(5, pool.AddString("Hum"));
            Assert.Equal(0, pool.AddString("Temp"));
            Assert.Equal(9, pool.AddString("Te"));
            byte[] expected = System.Text.Encoding.ASCII.GetBytes("Temp\0Hum\0Te\0");
            Assert.Equal(expected, pool.GetBuffer(false));
            Assert.Equal(expected, pool.GetBuffer(true));
        }

        // The composers list their boards by class name and make the dropped one by reflection:
        // each name must name a board class.
        [Fact]
        public void ComposersNameBoardClassesThatExist()
        {
            PLC modulo = new PLC();
            DDCCompact compact = new CPUC_IO44();
            DDCWce wce = new DDCWce();
            NewProject(modulo, compact, wce);
            foreach (Form composer in new Form[] { new global::PLCSketch.UI.UIPLCComposer(modulo),
                new global::PLCSketch.UI.UIPLCComposerDDCCompact(compact), new global::PLCSketch.UI.UIPLCComposerWce(wce) })
                using (composer)
                {
                    ArrayList library = (ArrayList)composer.GetType().GetField("BoardLibrary", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(composer);
                    Assert.NotEmpty(library);
                    foreach (global::PLCSketch.UI.BoardElement element in library)
                        Assert.True(typeof(Board).IsAssignableFrom(typeof(PLC).Assembly.GetType(element.Class)), composer.GetType().Name + ": " + element.Class);
                }
        }

        static bool Find(HMINodeGroup group, string name)
        {
            foreach (HMINode node in group.Nodes)
                if (node.Name == name || (node is HMINodeGroup && Find((HMINodeGroup)node, name))) return true;
            return false;
        }
    }
}
