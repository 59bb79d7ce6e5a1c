using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using PLCSketch;
using RalroVio.Controls;
using Xunit;

namespace Embedded.Tests.PLCSketch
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

        // The HEX file read back as MainForm.11 reads it: address -> byte.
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
            string entry = Path.Combine(Path.GetTempPath(), "plcsketch-entry.exe");
            if (!File.Exists(entry))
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
            finally { AppDomain.Unload(domain); }
        }

        // Compiles a project whose PLC runs one program with the block (its wiring pins hidden, so
        // they take constants) and checks the HEX files (a DDC Compact's field data goes to its
        // boards' buffers, no Field file), the block's configuration in the program file, and the
        // 1234 (D2 04) a timer's internal setpoint puts at byte spAt of it.
        static void Rebuild(PLC plc, CodeBlock block, int spAt)
        {
            string failure = "";
            ModelTests t = new ModelTests();
            try
            {
                t.NewProject(plc);
                foreach (Pin p in block.Pins) if (p.HaveToConnect) p.Hide = true;
                AddProgram(plc, "Main", block);
                float progress = 0;
                new Compiler().RebuildPLC(plc, ref progress, 100);
                if (App.Errors.Count != 0) failure = Errors();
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
                }
            }
            catch (Exception e) { failure += e.ToString(); }
            finally { t.Dispose(); }
            AppDomain.CurrentDomain.SetData("failure", failure);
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

        static void RebuildDDCWce()
        {
            Rebuild(new DDCWce(), AddBlockWce.CreateForLibrary(), -1);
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
        public void DDCWceProjectCompilesAnAdderIntoItsHexFiles()
        {
            InOwnDomain(RebuildDDCWce);
        }

        [Fact]
        public void NewPLCGetsTheDefaultLinkerFileAndItsMemoryMap()
        {
            PLC plc = new PLC();
            NewProject(plc);
            Assert.True(File.Exists(plc.LinkerFilePath));
            Assert.Equal(0x18C00, plc.CVArea.Address);
            Assert.Empty(App.Errors);
        }
    }
}
