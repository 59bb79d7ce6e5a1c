/*
 * Builds an on-disk block library as a tree of folders holding ".lib" files. Each Create… method
 * that builds a category makes a folder under the parent directory. For each entry it creates a
 * new diagram, adds one block, sets an image index (and usually a help text), and saves it as
 * "<name>.lib". The blocks come from a type's CreateForLibrary factory or, for IO, are built
 * directly from a pin list. CreateLibraryDDCWce calls the category builders in a fixed sequence
 * and then writes a sort.txt listing category names in order, and CreateDDCWceIOs writes a similar
 * sort.txt inside its own folder. No fields are shared, so the only state passed between methods
 * is the directory tree on disk.
 */
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Text;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class Library
	{
		/// <summary>
		/// Writes three flip-flop entries (JK, T, D) into a "Flip Flop" folder. It uses a plain
		/// Diagram with no Help assigned, and all three share image index 33.
		/// </summary>
		private static void CreateFlipFlopsDDCCompact(System.IO.DirectoryInfo parentdirectory)
		{
			// Paths are built by concatenating with a backslash separator. DirectoryInfo.Create
			// does nothing when the folder already exists, so running this again reuses the
			// folder.
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "Flip Flop");
			directory.Create();
			RalroVio.Controls.Diagram diagram; 
			string name;
			CodeBlock block;

			// A fresh diagram for every entry means each saved file contains only the single block
			// added right after it.
			diagram = new Diagram();
			name = "Flip Flop JK";
			block = FlipFlopJKBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 33;
			// The file name is the display name plus ".lib", so renaming an entry here changes the
			// file it produces.
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new Diagram();
			name = "Flip Flop T";
			block = FlipFlopTBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 33;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new Diagram();
			name = "Flip Flop D";
			block = FlipFlopDBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 33;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
		}

		/// <summary>
		/// Fills "Timer e Contatori" with the C-suffixed timer, periodic on/off, counter, time
		/// counter, PWM and 3P converter blocks. Most display names are read from resource strings,
		/// so the saved file names follow those resources.
		/// </summary>
		private static void CreateTimersCompact(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "Timer e Contatori");
			directory.Create();
			LibBlockDiagram diagram; 
			string name;
			CodeBlock block;

			diagram = new LibBlockDiagram();
			// The resource lookup result becomes part of the path at the Save below, so any change
			// to the BLOCK_TIMER_01 text renames the file.
			name = App.Resources.GetString("BLOCK_TIMER_01");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER01;
			block = TimerBlockC.CreateForLibrary(TimerBlockC.TimerTypes.Type01);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_TIMER_02");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER02;
			block = TimerBlockC.CreateForLibrary(TimerBlockC.TimerTypes.Type02);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_TIMER_03");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER03;
			block = TimerBlockC.CreateForLibrary(TimerBlockC.TimerTypes.Type03);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_PONOFFDAILY");
			// This entry and the next call POnOffBlockC.CreateForLibrary with the same first two
			// arguments (4, 8). They differ only in the boolean, and each has its own resource
			// name and help text.
			block = POnOffBlockC.CreateForLibrary(4, 8, true);
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_PONOFFDAILY;
			diagram.AddBlock(block);
			diagram.ImageIndex = 28;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_PONOFF");
			block = POnOffBlockC.CreateForLibrary(4, 8, false);
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_PONOFF;
			diagram.AddBlock(block);
			diagram.ImageIndex = 28;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_COUNTER16_UPDOWN");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UPDOWN;
			// The three 16-bit counter entries differ only in the CounterTypes value, the resource
			// key for the name and the help text. All of them use image index 27.
			block = Counter16BlockC.CreateForLibrary(Counter16BlockC.CounterTypes.UPDOWN);
			diagram.AddBlock(block);
			diagram.ImageIndex = 27;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_COUNTER16_DOWN");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_DOWN;
			block = Counter16BlockC.CreateForLibrary(Counter16BlockC.CounterTypes.DOWN);
			diagram.AddBlock(block);
			diagram.ImageIndex = 27;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_COUNTER16_UP");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
			block = Counter16BlockC.CreateForLibrary(Counter16BlockC.CounterTypes.UP);
			diagram.AddBlock(block);
			diagram.ImageIndex = 27;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

            diagram = new LibBlockDiagram();
            name = App.Resources.GetString("BLOCK_TIMECOUNTER");
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
            block = TimeCounterC.CreateForLibrary();
            diagram.AddBlock(block);
			diagram.ImageIndex = 27;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			// This name is a literal rather than a resource lookup, so the file name stays the
			// same whatever the resource strings contain.
			name = "Generatore PWM";
			block = PWMBlockC.CreateForLibrary();
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_PWM;
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Convertitore 3P";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_C3P;
			block = Conv3PBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

		}

		/// <summary>
		/// Entry point for the Wce library. The category builders run in sequence, each creating
		/// its own subfolder, and sort.txt is written only after all of them return. An exception
		/// thrown by any builder leaves this method before sort.txt is written, because only the
		/// file writing sits inside the try.
		/// </summary>
		private static void CreateLibraryDDCWce(System.IO.DirectoryInfo parentdirectory)
		{
			CreateDDCWceVariables(parentdirectory);
			CreateDDCWceFix(parentdirectory);
			CreateDDCWceIOs(parentdirectory);
			CreateHVACDDCWce(parentdirectory);
			CreateComDDCWce(parentdirectory);
			CreateTimersWce(parentdirectory);
			CreateCastWce(parentdirectory);
			CreateLogicGatesWce(parentdirectory);
			CreateMathematicDDCWce(parentdirectory);
			// The writer is declared outside the try so the finally block can still reach it and
			// close it.
			StreamWriter file = null;
			// Any exception while creating or writing sort.txt is caught and discarded. The
			// library folders already saved stay in place, and no error reaches the caller.
			try
			{
				// The path here is built from parentdirectory's ToString, which returns the path
				// as it was originally given, while the other methods use FullName. With an
				// absolute parent path both give the same location.
				file = new StreamWriter(parentdirectory + @"\" + "sort.txt" );
				// Each line is a category folder name, optionally followed by ";" and a number,
				// and the lines are written in the order the categories should be listed. Of the
				// names written, "IO", "Variabili" and "Moduli Utente" carry a number.
				file.WriteLine("IO;18");
				file.WriteLine("Variabili;19");
				file.WriteLine("RTOS");
				file.WriteLine("Porte Logiche");
				file.WriteLine("Flip Flop");
				file.WriteLine("Calcolo");
				file.WriteLine("Timer e Contatori");
				file.WriteLine("Operatori");
				file.WriteLine("HVAC");
				file.WriteLine("Comunicazione");
				file.WriteLine("Moduli Utente;45");
				// Flush happens inside the try, so a failure while pushing the buffered text to
				// disk lands in the empty catch instead of escaping.
				file.Flush();
			}
			catch
			{
			}
			finally
			{
				// The writer is null only if the StreamWriter constructor itself threw, so Close
				// runs whenever a file was actually opened.
				if( file != null ) file.Close();
			}
		}

		/// <summary>
		/// Writes the five HVAC entries (PID, on/off regulator, compensator, ramp, scenarios) into
		/// an "HVAC" folder. Each entry has its own help text, and image indices 32, 37 or 36 are
		/// set per entry.
		/// </summary>
		private static void CreateHVACDDCWce(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "HVAC");
			directory.Create();
			LibBlockDiagram  diagram; 
			string name;
			CodeBlock block;

			diagram = new LibBlockDiagram();
			name = "Regolatore PID";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_PID;
			block = PIDBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 32;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Regolatore On Off";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_REGONOFF;
			block = ROnOffBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 32;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Compensatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COMPENSATOR;
			block = CompensatorBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 37;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Rampatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_RAMP;
			block = RampBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 37;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Scenari";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_SCENARIO;
			block = ScenarioBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 36;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
		}

		/// <summary>
		/// Writes two communication entries, a Modbus master and a fancoil panel, into
		/// "Comunicazione". Both use image index 33.
		/// </summary>
		private static void CreateComDDCWce(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "Comunicazione");
			directory.Create();
			LibBlockDiagram  diagram; 
			string name;
			CodeBlock block;

			diagram = new LibBlockDiagram();
			name = "Modbus Master";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_MODBUSMASTER;
			block = ModbusMasterBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 33;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Pannello SMT131";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_PANELFANCOIL1;
			block = FancoilPanel01Wce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 33;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
		}

		/// <summary>
		/// Builds "Calcolo" with three subfolders: "Confronto" for comparison blocks, a nested
		/// "Calcolo" for arithmetic blocks and "Bit a Bit" for bitwise blocks. The single subdir
		/// variable is reassigned between groups, so each Save writes into whichever subfolder was
		/// assigned most recently above it. Moving an entry across a reassignment therefore moves
		/// its file to another folder.
		/// </summary>
		private static void CreateMathematicDDCWce(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "Calcolo");
			directory.Create();
			// The comparator and min/max entries below are saved here, not directly in "Calcolo".
			System.IO.DirectoryInfo subdir = new System.IO.DirectoryInfo(directory.FullName + @"\" + "Confronto");
			subdir.Create();
			LibBlockDiagram  diagram; 
			string name;
			CodeBlock block;

			diagram = new LibBlockDiagram();
			name = "Comparatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COMPARATOR;
			block = ComparerBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 2;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Minimo Massimo";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_MINMAX;
			block = MinMaxBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 2;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			// From this point subdir points to "Calcolo\Calcolo", which holds the arithmetic
			// entries up to the next reassignment.
			subdir = new System.IO.DirectoryInfo(directory.FullName + @"\" + "Calcolo");
			subdir.Create();

			diagram = new LibBlockDiagram();
			name = "Sommatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_ADD;
			block = AddBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 23;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Sottrattore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_SUB;
			block = SubBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			// Image indices differ per operator here: add 23, subtract 24, multiply 25, and divide
			// and remainder both 26.
			diagram.ImageIndex = 24;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Moltiplicatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_MUL;
			block = MulBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 25;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Divisore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_DIV;
			block = DivBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 26;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Resto e Modulo";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_MODULE;
			block = ModuleBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 26;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Mediatore";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_AVG;
			block = AVGBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 30;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Cambia Segno";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_CHANGESIGN;
			block = ChangeBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 31;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Valore Assoluto";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_ABS;
			block = ABSBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 35;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Funzione Matematica";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_MATHFUNCTION;
			block = MathFunctionBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 35;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			// The last reassignment of subdir, after which the logic-operator and complement
			// entries go into "Bit a Bit".
			subdir = new System.IO.DirectoryInfo(directory.FullName + @"\" + "Bit a Bit");
			subdir.Create();

			diagram = new LibBlockDiagram();
			name = "Operatore Logico";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_LOGICBIT;
			block = OPLBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 1;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Complemento";			
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_NOTBIT;
			block = InvertBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 1;
			diagram.Save(subdir.FullName + @"\" + name + ".lib");

		}

		/// <summary>
		/// Wce version of the timer category, writing into the same "Timer e Contatori" folder name
		/// as CreateTimersCompact. Its set uses Wce block classes and adds a frequency counter but
		/// no time counter. Its counters use the BLOCK_COUNTERWCE_* resource keys, so their file
		/// names come from different resource texts than the 16-bit counters.
		/// </summary>
		private static void CreateTimersWce(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "Timer e Contatori");
			directory.Create();
			LibBlockDiagram  diagram; 
			string name;
			CodeBlock block;

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_TIMER_01");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER01;
			// TimerBlockWce is given its own TimerTypes enum value, not the TimerBlockC one used
			// in CreateTimersCompact.
			block = TimerBlockWce.CreateForLibrary(TimerBlockWce.TimerTypes.Type01);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_TIMER_02");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER02;
			block = TimerBlockWce.CreateForLibrary(TimerBlockWce.TimerTypes.Type02);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_TIMER_03");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER03;
			block = TimerBlockWce.CreateForLibrary(TimerBlockWce.TimerTypes.Type03);
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_FREQUENCYCOUNTER");
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_FREQUENCYCOUNTER;
			block = FrequencyCounterBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_PONOFFDAILY");
			// The Wce periodic on/off blocks use (8, 8, …) where the compact ones use (4, 8, …).
			// As before, only the boolean separates the daily entry from the next one.
			block = POnOffBlockWce.CreateForLibrary(8, 8, true);
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_PONOFFDAILY;
			diagram.AddBlock(block);
			diagram.ImageIndex = 28;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = App.Resources.GetString("BLOCK_PONOFF");
			block = POnOffBlockWce.CreateForLibrary(8, 8, false);
			diagram.Help = PLCSketch.Resources.ResStrings.HELP_PONOFF;
			diagram.AddBlock(block);
			diagram.ImageIndex = 28;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Generatore PWM";
			block = PWMBlockWce.CreateForLibrary();
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_PWM;
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

			diagram = new LibBlockDiagram();
			name = "Convertitore 3P";
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_C3P;
			block = Conv3PBlockWce.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 3;
			diagram.Save(directory.FullName + @"\" + name + ".lib");

            diagram = new LibBlockDiagram();
            name = App.Resources.GetString("BLOCK_COUNTERWCE_UPDOWN");
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UPDOWN;
            // The counter variant is selected by CounterBlockWce.CounterTypes, giving up/down,
            // down-only and up-only entries that all use image index 27.
            block = CounterBlockWce.CreateForLibrary(CounterBlockWce.CounterTypes.UPDOWN);
            diagram.AddBlock(block);
            diagram.ImageIndex = 27;
            diagram.Save(directory.FullName + @"\" + name + ".lib");

            diagram = new LibBlockDiagram();
            name = App.Resources.GetString("BLOCK_COUNTERWCE_DOWN");
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_DOWN;
            block = CounterBlockWce.CreateForLibrary(CounterBlockWce.CounterTypes.DOWN);
            diagram.AddBlock(block);
            diagram.ImageIndex = 27;
            diagram.Save(directory.FullName + @"\" + name + ".lib");

            diagram = new LibBlockDiagram();
            name = App.Resources.GetString("BLOCK_COUNTERWCE_UP");
            diagram.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
            block = CounterBlockWce.CreateForLibrary(CounterBlockWce.CounterTypes.UP);
            diagram.AddBlock(block);
			diagram.ImageIndex = 27;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
		}

		/// <summary>
		/// Builds the four IO entries (analog input, analog output, digital input, digital output)
		/// from explicit pin lists rather than factories. The display names are collected in
		/// libnames so that sort.txt in the IO folder lists them in the order they were saved.
		/// </summary>
		private static void CreateDDCWceIOs(System.IO.DirectoryInfo parentdirectory)
		{
			System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(parentdirectory.FullName + @"\" + "IO");
			directory.Create();
			RalroVio.Controls.Diagram  diagram; 
			string name;
			IOBlock block;
			// One pin list is used for all four blocks and is cleared before each block is built.
			// The four display names are gathered here as each file is saved.
			ArrayList pins = new ArrayList();
			StringCollection libnames = new StringCollection();

			diagram = new Diagram();
			name = "Ingresso analogico";
			// Every IO block is constructed with the literal name "??". Only the file name differs
			// from entry to entry.
			string newname = "??";
			pins.Clear();
			// Input entries get a single pin "Y" built with true, 0, 999, while output entries get
			// a single pin "X" built with false, 0, 0. The analog input uses Pin.Types.Real, but
			// the analog output below uses Pin.Types.Analog.
			pins.Add(new Pin("Y",Pin.Types.Real,true,0,999));
			block = new IOBlock(newname,pins);
			diagram.AddBlock(block);
			diagram.ImageIndex = 20;
			// The identifier is assigned after AddBlock and before Save. The four entries take
			// 2000, 2001, 2002 and 2003 in the order they are created here.
			block.Identifier = 2000;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
			// A name is recorded only after its Save call returns, so sort.txt lists only entries
			// whose save did not throw.
			libnames.Add(name);

			diagram = new Diagram();
			name = "Uscita analogica";
			newname = "??";
			pins.Clear();
			pins.Add(new Pin("X",Pin.Types.Analog,false,0,0));
			block = new IOBlock(newname,pins);
			diagram.AddBlock(block);
			diagram.ImageIndex = 21;
			block.Identifier = 2001;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
			libnames.Add(name);

			diagram = new Diagram();
			name = "Ingresso Digitale";
			newname = "??";
			pins.Clear();
			pins.Add(new Pin("Y",Pin.Types.Bin,true,0,999));
			block = new IOBlock(newname,pins);
			diagram.AddBlock(block);
			diagram.ImageIndex = 22;
			block.Identifier = 2002;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
			libnames.Add(name);

			diagram = new Diagram();
			name = "Uscita Digitale";
			newname = "??";
			pins.Clear();
			pins.Add(new Pin("X",Pin.Types.Bin,false,0,0));
			block = new IOBlock(newname,pins);
			diagram.AddBlock(block);
			diagram.ImageIndex = 34;
			block.Identifier = 2003;
			diagram.Save(directory.FullName + @"\" + name + ".lib");
			libnames.Add(name);

			StreamWriter file = null;
			try
			{
				// This sort.txt sits inside the IO folder, not beside the category folders. It
				// gets one line per IO entry: Ingresso analogico, Uscita analogica, Ingresso
				// Digitale, Uscita Digitale.
				file = new StreamWriter(directory.FullName + @"\" + "sort.txt");
				foreach (string itemname in libnames)
				{					
					file.WriteLine(itemname);
				}
				// As in CreateLibraryDDCWce, write or flush errors are swallowed by the empty
				// catch, and the finally closes the writer only if it was opened.
				file.Flush();
			}
			catch
			{
			}
			finally
			{
				if( file != null ) file.Close();
			}
			libnames.Clear();
		}
	}
}
