/*
 * Builds the block library on disk as a tree of category folders, each holding .lib files that
 * carry one block, a help text and an image index. Every entry follows the same steps: create a
 * diagram, set Help, add the block returned by a static CreateForLibrary factory, set ImageIndex,
 * then Save to folder\name.lib. CreateStandAlone is the entry point shown here: it calls the other
 * category builders and writes its own gate, operator and cast entries. Last, it writes sort.txt
 * in the parent folder to list the category order. CreateTimers and CreateLogicGates build the
 * same folders and file names as their stand-alone counterparts, but they use the non-SA block
 * factories.
 */
using RalroVio.Controls;
using System.IO;
using System.Text;

namespace PLCSketch
{
	public partial class Library
	{
		/// <summary>
		/// Fills parentdirectory with the stand-alone library. It first calls the variable, fix and
		/// IO builders, and later the flip-flop, timer and panel builders. It saves its own logic
		/// gates, shift operators and cast blocks in between, and writes sort.txt only after every
		/// category folder has been handled.
		/// </summary>
		private static void CreateStandAlone(DirectoryInfo parentdirectory)
		{
			// These three helpers each get only the parent folder, so each one chooses and creates
			// its own subfolder.
			Library.CreateStandAloneVariables(parentdirectory);
			Library.CreateStandAloneFix(parentdirectory);
			Library.CreateStandAloneIOs(parentdirectory);
			// Paths are joined with a literal backslash, so the layout assumes Windows-style
			// separators. DirectoryInfo.Create does nothing if the folder already exists, so
			// rebuilding into an existing tree does not fail here.
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Porte Logiche");
			directoryInfo.Create();
			// The drum, math and HVAC builders run between creating the gates folder and saving
			// into it. They do not depend on this folder, so moving them does not change what is
			// written here.
			Library.CreateDrumsStandAlone(parentdirectory);
			Library.CreateMathematicStandAlone(parentdirectory);
			Library.CreateHVACStandAlone(parentdirectory);
			// First gate entry. The six gates that follow all use ImageIndex 1 and differ only in
			// gate type, the inversion flag, the help text and the file name.
			LibBlockDiagram libBlockDiagram = new LibBlockDiagram();
			libBlockDiagram.Help = PLCSketch.Resources.ResStrings.HELP_AND;
			// The boolean selects the inverted form. AND with false is saved as "And", and the
			// same call with true further down is saved as "Nand" with HELP_NAND. OR/true gives
			// "Nor" and XOR/true gives "XNor".
			CodeBlock codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.AND, false);
			libBlockDiagram.AddBlock(codeBlock);
			libBlockDiagram.ImageIndex = 1;
			// The file name is a fixed literal, not a resource string. Renaming it changes the
			// file that sort and lookup code on disk will see.
			libBlockDiagram.Save(directoryInfo.FullName + "\\" + "And" + ".lib");
			LibBlockDiagram libBlockDiagram2 = new LibBlockDiagram();
			libBlockDiagram2.Help = PLCSketch.Resources.ResStrings.HELP_OR;
			codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.OR, false);
			libBlockDiagram2.AddBlock(codeBlock);
			libBlockDiagram2.ImageIndex = 1;
			libBlockDiagram2.Save(directoryInfo.FullName + "\\" + "Or" + ".lib");
			LibBlockDiagram libBlockDiagram3 = new LibBlockDiagram();
			libBlockDiagram3.Help = PLCSketch.Resources.ResStrings.HELP_XOR;
			codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.XOR, false);
			libBlockDiagram3.AddBlock(codeBlock);
			libBlockDiagram3.ImageIndex = 1;
			libBlockDiagram3.Save(directoryInfo.FullName + "\\" + "Xor" + ".lib");
			LibBlockDiagram libBlockDiagram4 = new LibBlockDiagram();
			libBlockDiagram4.Help = PLCSketch.Resources.ResStrings.HELP_NAND;
			// AND with inversion set: this is the NAND entry, matched to HELP_NAND and the "Nand"
			// file.
			codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.AND, true);
			libBlockDiagram4.AddBlock(codeBlock);
			libBlockDiagram4.ImageIndex = 1;
			libBlockDiagram4.Save(directoryInfo.FullName + "\\" + "Nand" + ".lib");
			LibBlockDiagram libBlockDiagram5 = new LibBlockDiagram();
			libBlockDiagram5.Help = PLCSketch.Resources.ResStrings.HELP_NOR;
			codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.OR, true);
			libBlockDiagram5.AddBlock(codeBlock);
			libBlockDiagram5.ImageIndex = 1;
			libBlockDiagram5.Save(directoryInfo.FullName + "\\" + "Nor" + ".lib");
			LibBlockDiagram libBlockDiagram6 = new LibBlockDiagram();
			libBlockDiagram6.Help = PLCSketch.Resources.ResStrings.HELP_XNOR;
			codeBlock = LogicGateBlockStandAlone.CreateForLibrary(LogicGateBlock.GateTypes.XOR, true);
			libBlockDiagram6.AddBlock(codeBlock);
			libBlockDiagram6.ImageIndex = 1;
			libBlockDiagram6.Save(directoryInfo.FullName + "\\" + "XNor" + ".lib");
			LibBlockDiagram libBlockDiagram7 = new LibBlockDiagram();
			libBlockDiagram7.Help = PLCSketch.Resources.ResStrings.HELP_NOT;
			// NOT has its own factory with no gate type or flag. It is still saved into the same
			// gates folder with the same image index.
			codeBlock = NotBitBlockStandAlone.CreateForLibrary();
			libBlockDiagram7.AddBlock(codeBlock);
			libBlockDiagram7.ImageIndex = 1;
			libBlockDiagram7.Save(directoryInfo.FullName + "\\" + "Not" + ".lib");
			// directoryInfo is reused and now points at the "Operatori" folder. From here on,
			// directoryInfo2 holds the current subfolder beneath it.
			directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			directoryInfo.Create();
			// The switch, multiplex, demultiplex, bit move, move and sample-and-hold entries below
			// are all saved into this "Spostamenti" subfolder.
			DirectoryInfo directoryInfo2 = new DirectoryInfo(directoryInfo.FullName + "\\Spostamenti");
			directoryInfo2.Create();
			LibBlockDiagram libBlockDiagram8 = new LibBlockDiagram();
			libBlockDiagram8.Help = PLCSketch.Resources.ResStrings.HELP_SWITCH;
			// Unlike the gates, these factories return their concrete SA types, which are passed
			// straight to AddBlock.
			AnalogSwitchBlockSA analogSwitchBlockSA = AnalogSwitchBlockSA.CreateForLibrary();
			libBlockDiagram8.AddBlock(analogSwitchBlockSA);
			// Switch, multiplex and demultiplex share image 36. The move, bit move,
			// sample-and-hold and slicer entries use 14.
			libBlockDiagram8.ImageIndex = 36;
			libBlockDiagram8.Save(directoryInfo2.FullName + "\\" + "Deviatore" + ".lib");
			LibBlockDiagram libBlockDiagram9 = new LibBlockDiagram();
			libBlockDiagram9.Help = PLCSketch.Resources.ResStrings.HELP_MULTIPLEX;
			MultiplexBlockSA multiplexBlockSA = MultiplexBlockSA.CreateForLibrary();
			libBlockDiagram9.AddBlock(multiplexBlockSA);
			libBlockDiagram9.ImageIndex = 36;
			libBlockDiagram9.Save(directoryInfo2.FullName + "\\" + "Multiplex" + ".lib");
			LibBlockDiagram libBlockDiagram10 = new LibBlockDiagram();
			libBlockDiagram10.Help = PLCSketch.Resources.ResStrings.HELP_DEMULTIPLEX;
			DemultiplexBlockSA demultiplexBlockSA = DemultiplexBlockSA.CreateForLibrary();
			libBlockDiagram10.AddBlock(demultiplexBlockSA);
			libBlockDiagram10.ImageIndex = 36;
			libBlockDiagram10.Save(directoryInfo2.FullName + "\\" + "Demultiplex" + ".lib");
			LibBlockDiagram libBlockDiagram11 = new LibBlockDiagram();
			libBlockDiagram11.Help = PLCSketch.Resources.ResStrings.HELP_MOVEBIT;
			// The single-bit move and the plain move get separate files ("Sposta Bit" and
			// "Sposta") with their own help strings, but they share an image.
			MoveBitBlockStandAlone moveBitBlockStandAlone = MoveBitBlockStandAlone.CreateForLibrary();
			libBlockDiagram11.AddBlock(moveBitBlockStandAlone);
			libBlockDiagram11.ImageIndex = 14;
			libBlockDiagram11.Save(directoryInfo2.FullName + "\\" + "Sposta Bit" + ".lib");
			LibBlockDiagram libBlockDiagram12 = new LibBlockDiagram();
			libBlockDiagram12.Help = PLCSketch.Resources.ResStrings.HELP_MOVE;
			MoveBlockSA moveBlockSA = MoveBlockSA.CreateForLibrary();
			libBlockDiagram12.AddBlock(moveBlockSA);
			libBlockDiagram12.ImageIndex = 14;
			libBlockDiagram12.Save(directoryInfo2.FullName + "\\" + "Sposta" + ".lib");
			LibBlockDiagram libBlockDiagram13 = new LibBlockDiagram();
			libBlockDiagram13.Help = PLCSketch.Resources.ResStrings.HELP_SWITCH;
			AnalogSwitchBlockSA analogSwitchBlockSA2 = AnalogSwitchBlockSA.CreateForLibrary();
			libBlockDiagram13.AddBlock(analogSwitchBlockSA2);
			libBlockDiagram13.ImageIndex = 36;
			libBlockDiagram13.Save(directoryInfo2.FullName + "\\" + "Deviatore" + ".lib");
			LibBlockDiagram libBlockDiagram14 = new LibBlockDiagram();
			libBlockDiagram14.Help = PLCSketch.Resources.ResStrings.HELP_SH;
			SampleAndHoldBlockSA sampleAndHoldBlockSA = SampleAndHoldBlockSA.CreateForLibrary();
			libBlockDiagram14.AddBlock(sampleAndHoldBlockSA);
			libBlockDiagram14.ImageIndex = 14;
			libBlockDiagram14.Save(directoryInfo2.FullName + "\\" + "Sample Hold" + ".lib");
			// directoryInfo2 is reassigned to the "Cast" sibling folder under "Operatori", so the
			// slicer does not land in "Spostamenti".
			directoryInfo2 = new DirectoryInfo(directoryInfo.FullName + "\\Cast");
			directoryInfo2.Create();
			LibBlockDiagram libBlockDiagram15 = new LibBlockDiagram();
			libBlockDiagram15.Help = PLCSketch.Resources.ResStrings.HELP_SLICER;
			SlicerBlockSA slicerBlockSA = SlicerBlockSA.CreateForLibrary();
			libBlockDiagram15.AddBlock(slicerBlockSA);
			libBlockDiagram15.ImageIndex = 14;
			libBlockDiagram15.Save(directoryInfo2.FullName + "\\" + "Slicer" + ".lib");
			// Flip-flops, timers/counters and panel screens are built last. Each call creates its
			// own subfolder under parentdirectory.
			Library.CreateFlipFlops(parentdirectory);
			Library.CreateTimersStandAlone(parentdirectory);
			Library.CreateStandAloneGPanel(parentdirectory);
			// Declared outside the try so that the finally block can close the writer whether or
			// not a write throws.
			StreamWriter streamWriter = null;
			try
			{
				// The file is written directly in parentdirectory, beside the category folders. A
				// StreamWriter built from a path replaces any existing file rather than adding to
				// it.
				streamWriter = new StreamWriter(parentdirectory + "\\sort.txt");
				// One category name per line, in display order. Some names carry a ";number"
				// suffix and others do not, and the names match the folder names created by the
				// builders.
				streamWriter.WriteLine("IO;18");
				streamWriter.WriteLine("Variabili;19");
				streamWriter.WriteLine("RTOS");
				streamWriter.WriteLine("Porte Logiche");
				streamWriter.WriteLine("Flip Flop");
				streamWriter.WriteLine("Calcolo");
				streamWriter.WriteLine("Timer e Contatori");
				streamWriter.WriteLine("Operatori");
				streamWriter.WriteLine("HVAC");
				streamWriter.WriteLine("Moduli Utente;45");
				// Flush pushes the buffered lines to disk before Close. Any exception while
				// opening or writing lands in the empty catch, so CreateStandAlone returns
				// normally and sort.txt may be missing or partly written.
				streamWriter.Flush();
			}
			catch
			{
			}
			finally
			{
				// If the StreamWriter constructor threw, the variable is still null and there is
				// nothing to close.
				if (streamWriter != null)
				{
					streamWriter.Close();
				}
			}
		}
		/// <summary>
		/// Builds the "Timer e Contatori" folder with the non-SA factories: three timer types,
		/// up/down, down and up counters, daily and plain on/off blocks, PWM and the three-point
		/// converter. Except for the timers, the entry order differs from CreateTimersStandAlone.
		/// </summary>
		private static void CreateTimers(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Timer e Contatori");
			directoryInfo.Create();
			LibBlockDiagram libBlockDiagram = new LibBlockDiagram();
			libBlockDiagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER01;
			CodeBlock codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
			libBlockDiagram.AddBlock(codeBlock);
			libBlockDiagram.ImageIndex = 3;
			// The file name comes from the resource string for the key, so changing that text
			// renames the saved file. The same keys are used in CreateTimersStandAlone, so both
			// methods write to the same paths.
			libBlockDiagram.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_01") + ".lib");
			LibBlockDiagram libBlockDiagram2 = new LibBlockDiagram();
			libBlockDiagram2.Help = PLCSketch.Resources.ResStrings.HELP_TIMER02;
			codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type02);
			libBlockDiagram2.AddBlock(codeBlock);
			libBlockDiagram2.ImageIndex = 3;
			libBlockDiagram2.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_02") + ".lib");
			// Same setup as the other entries, only written with an object initializer. Help is
			// set before the block is added, just as in the other entries.
			LibBlockDiagram libBlockDiagram3 = new LibBlockDiagram
			{
				Help = PLCSketch.Resources.ResStrings.HELP_TIMER03
			};
			codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type03);
			libBlockDiagram3.AddBlock(codeBlock);
			libBlockDiagram3.ImageIndex = 3;
			libBlockDiagram3.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_03") + ".lib");
			LibBlockDiagram libBlockDiagram4 = new LibBlockDiagram();
			libBlockDiagram4.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UPDOWN;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.UPDOWN);
			libBlockDiagram4.AddBlock(codeBlock);
			// All counter entries use image 27, while the timers, PWM and converter use 3.
			libBlockDiagram4.ImageIndex = 27;
			libBlockDiagram4.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_UPDOWN") + ".lib");
			LibBlockDiagram libBlockDiagram5 = new LibBlockDiagram();
			libBlockDiagram5.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_DOWN;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.DOWN);
			libBlockDiagram5.AddBlock(codeBlock);
			libBlockDiagram5.ImageIndex = 27;
			libBlockDiagram5.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_DOWN") + ".lib");
			LibBlockDiagram libBlockDiagram6 = new LibBlockDiagram();
			libBlockDiagram6.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.UP);
			libBlockDiagram6.AddBlock(codeBlock);
			libBlockDiagram6.ImageIndex = 27;
			libBlockDiagram6.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_UP") + ".lib");
			LibBlockDiagram libBlockDiagram7 = new LibBlockDiagram();
			libBlockDiagram7.Help = PLCSketch.Resources.ResStrings.HELP_PONOFFDAILY;
			// The boolean picks the daily variant. True is paired with HELP_PONOFFDAILY and the
			// BLOCK_PONOFFDAILY file, and false with HELP_PONOFF below.
			codeBlock = POnOffBlock.CreateForLibrary(true);
			libBlockDiagram7.AddBlock(codeBlock);
			libBlockDiagram7.ImageIndex = 28;
			libBlockDiagram7.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_PONOFFDAILY") + ".lib");
			LibBlockDiagram libBlockDiagram8 = new LibBlockDiagram();
			// Here the block is created before Help is set. The order does not matter, because
			// nothing is added until AddBlock.
			codeBlock = POnOffBlock.CreateForLibrary(false);
			libBlockDiagram8.Help = PLCSketch.Resources.ResStrings.HELP_PONOFF;
			libBlockDiagram8.AddBlock(codeBlock);
			libBlockDiagram8.ImageIndex = 28;
			libBlockDiagram8.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_PONOFF") + ".lib");
			LibBlockDiagram libBlockDiagram9 = new LibBlockDiagram();
			codeBlock = PWMBlock.CreateForLibrary();
			libBlockDiagram9.Help = PLCSketch.Resources.ResStrings.HELP_PWM;
			libBlockDiagram9.AddBlock(codeBlock);
			libBlockDiagram9.ImageIndex = 3;
			// PWM and the three-point converter use fixed Italian file names, not resource keys,
			// so their names do not follow the resource strings.
			libBlockDiagram9.Save(directoryInfo.FullName + "\\" + "Generatore PWM" + ".lib");
			LibBlockDiagram libBlockDiagram10 = new LibBlockDiagram();
			libBlockDiagram10.Help = PLCSketch.Resources.ResStrings.HELP_C3P;
			codeBlock = Conv3PBlock.CreateForLibrary();
			libBlockDiagram10.AddBlock(codeBlock);
			libBlockDiagram10.ImageIndex = 3;
			libBlockDiagram10.Save(directoryInfo.FullName + "\\" + "Convertitore 3P" + ".lib");
		}
		/// <summary>
		/// Stand-alone version of CreateTimers, called from CreateStandAlone. It swaps in the SA
		/// factories for on/off, PWM and the converter, keeps the plain CounterBlock counters, and
		/// adds three Counter16BlockSA counters with their own file names.
		/// </summary>
		private static void CreateTimersStandAlone(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Timer e Contatori");
			directoryInfo.Create();
			LibBlockDiagram libBlockDiagram = new LibBlockDiagram();
			libBlockDiagram.Help = PLCSketch.Resources.ResStrings.HELP_TIMER01;
			CodeBlock codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
			libBlockDiagram.AddBlock(codeBlock);
			libBlockDiagram.ImageIndex = 3;
			libBlockDiagram.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_01") + ".lib");
			LibBlockDiagram libBlockDiagram2 = new LibBlockDiagram();
			libBlockDiagram2.Help = PLCSketch.Resources.ResStrings.HELP_TIMER02;
			codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type02);
			libBlockDiagram2.AddBlock(codeBlock);
			libBlockDiagram2.ImageIndex = 3;
			libBlockDiagram2.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_02") + ".lib");
			LibBlockDiagram libBlockDiagram3 = new LibBlockDiagram();
			libBlockDiagram3.Help = PLCSketch.Resources.ResStrings.HELP_TIMER03;
			codeBlock = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type03);
			libBlockDiagram3.AddBlock(codeBlock);
			libBlockDiagram3.ImageIndex = 3;
			libBlockDiagram3.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_TIMER_03") + ".lib");
			LibBlockDiagram libBlockDiagram4 = new LibBlockDiagram();
			// The two leading arguments are passed as given. As in CreateTimers, the final flag
			// selects the daily variant, and the false call below produces the plain on/off entry.
			codeBlock = POnOffBlockSA.CreateForLibrary(4, 4, true);
			libBlockDiagram4.Help = PLCSketch.Resources.ResStrings.HELP_PONOFFDAILY;
			libBlockDiagram4.AddBlock(codeBlock);
			libBlockDiagram4.ImageIndex = 28;
			libBlockDiagram4.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_PONOFFDAILY") + ".lib");
			LibBlockDiagram libBlockDiagram5 = new LibBlockDiagram();
			codeBlock = POnOffBlockSA.CreateForLibrary(4, 4, false);
			libBlockDiagram5.Help = PLCSketch.Resources.ResStrings.HELP_PONOFF;
			libBlockDiagram5.AddBlock(codeBlock);
			libBlockDiagram5.ImageIndex = 28;
			libBlockDiagram5.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_PONOFF") + ".lib");
			LibBlockDiagram libBlockDiagram6 = new LibBlockDiagram();
			// The SA PWM and converter blocks are saved under the same literal names as in
			// CreateTimers, "Generatore PWM" and "Convertitore 3P".
			codeBlock = PWMBlockSA.CreateForLibrary();
			libBlockDiagram6.Help = PLCSketch.Resources.ResStrings.HELP_PWM;
			libBlockDiagram6.AddBlock(codeBlock);
			libBlockDiagram6.ImageIndex = 3;
			libBlockDiagram6.Save(directoryInfo.FullName + "\\" + "Generatore PWM" + ".lib");
			LibBlockDiagram libBlockDiagram7 = new LibBlockDiagram();
			libBlockDiagram7.Help = PLCSketch.Resources.ResStrings.HELP_C3P;
			codeBlock = Conv3PBlockSA.CreateForLibrary();
			libBlockDiagram7.AddBlock(codeBlock);
			libBlockDiagram7.ImageIndex = 3;
			libBlockDiagram7.Save(directoryInfo.FullName + "\\" + "Convertitore 3P" + ".lib");
			// These three counters are the same CounterBlock entries CreateTimers writes, so this
			// folder holds both the plain counters and the 16-variant counters.
			LibBlockDiagram libBlockDiagram8 = new LibBlockDiagram();
			libBlockDiagram8.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UPDOWN;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.UPDOWN);
			libBlockDiagram8.AddBlock(codeBlock);
			libBlockDiagram8.ImageIndex = 27;
			libBlockDiagram8.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_UPDOWN") + ".lib");
			LibBlockDiagram libBlockDiagram9 = new LibBlockDiagram();
			libBlockDiagram9.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_DOWN;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.DOWN);
			libBlockDiagram9.AddBlock(codeBlock);
			libBlockDiagram9.ImageIndex = 27;
			libBlockDiagram9.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_DOWN") + ".lib");
			LibBlockDiagram libBlockDiagram10 = new LibBlockDiagram();
			libBlockDiagram10.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
			codeBlock = CounterBlock.CreateForLibrary(CounterBlock.CounterTypes.UP);
			libBlockDiagram10.AddBlock(codeBlock);
			libBlockDiagram10.ImageIndex = 27;
			libBlockDiagram10.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER_UP") + ".lib");
			// The 16-variant counters reuse the plain counters' help strings and image 27. Only
			// the resource key for the file name (BLOCK_COUNTER16_*) keeps them apart from the
			// CounterBlock files.
			LibBlockDiagram libBlockDiagram11 = new LibBlockDiagram();
			libBlockDiagram11.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UPDOWN;
			codeBlock = Counter16BlockSA.CreateForLibrary(Counter16BlockSA.CounterTypes.UPDOWN);
			libBlockDiagram11.AddBlock(codeBlock);
			libBlockDiagram11.ImageIndex = 27;
			libBlockDiagram11.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER16_UPDOWN") + ".lib");
			LibBlockDiagram libBlockDiagram12 = new LibBlockDiagram();
			libBlockDiagram12.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_DOWN;
			codeBlock = Counter16BlockSA.CreateForLibrary(Counter16BlockSA.CounterTypes.DOWN);
			libBlockDiagram12.AddBlock(codeBlock);
			libBlockDiagram12.ImageIndex = 27;
			libBlockDiagram12.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER16_DOWN") + ".lib");
			LibBlockDiagram libBlockDiagram13 = new LibBlockDiagram();
			libBlockDiagram13.Help = PLCSketch.Resources.ResStrings.HELP_COUNTER_UP;
			codeBlock = Counter16BlockSA.CreateForLibrary(Counter16BlockSA.CounterTypes.UP);
			libBlockDiagram13.AddBlock(codeBlock);
			libBlockDiagram13.ImageIndex = 27;
			libBlockDiagram13.Save(directoryInfo.FullName + "\\" + App.Resources.GetString("BLOCK_COUNTER16_UP") + ".lib");
		}
		/// <summary>
		/// Non-SA version of the gate entries written inline in CreateStandAlone. It uses the same
		/// folder, help strings, image index and file names, but builds LogicGateBlock and
		/// NotBitBlock instead of the stand-alone factories.
		/// </summary>
		private static void CreateLogicGates(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Porte Logiche");
			directoryInfo.Create();
			LibBlockDiagram libBlockDiagram = new LibBlockDiagram();
			libBlockDiagram.Help = PLCSketch.Resources.ResStrings.HELP_AND;
			// As in the stand-alone gates, false gives the plain gate and true the inverted one
			// (NAND, NOR, XNOR), with the help text and file name chosen to match.
			CodeBlock codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.AND, false);
			libBlockDiagram.AddBlock(codeBlock);
			libBlockDiagram.ImageIndex = 1;
			libBlockDiagram.Save(directoryInfo.FullName + "\\" + "And" + ".lib");
			LibBlockDiagram libBlockDiagram2 = new LibBlockDiagram();
			libBlockDiagram2.Help = PLCSketch.Resources.ResStrings.HELP_OR;
			codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.OR, false);
			libBlockDiagram2.AddBlock(codeBlock);
			libBlockDiagram2.ImageIndex = 1;
			libBlockDiagram2.Save(directoryInfo.FullName + "\\" + "Or" + ".lib");
			LibBlockDiagram libBlockDiagram3 = new LibBlockDiagram();
			libBlockDiagram3.Help = PLCSketch.Resources.ResStrings.HELP_XOR;
			codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.XOR, false);
			libBlockDiagram3.AddBlock(codeBlock);
			libBlockDiagram3.ImageIndex = 1;
			libBlockDiagram3.Save(directoryInfo.FullName + "\\" + "Xor" + ".lib");
			LibBlockDiagram libBlockDiagram4 = new LibBlockDiagram();
			libBlockDiagram4.Help = PLCSketch.Resources.ResStrings.HELP_NAND;
			codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.AND, true);
			libBlockDiagram4.AddBlock(codeBlock);
			libBlockDiagram4.ImageIndex = 1;
			libBlockDiagram4.Save(directoryInfo.FullName + "\\" + "Nand" + ".lib");
			LibBlockDiagram libBlockDiagram5 = new LibBlockDiagram();
			libBlockDiagram5.Help = PLCSketch.Resources.ResStrings.HELP_NOR;
			codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.OR, true);
			libBlockDiagram5.AddBlock(codeBlock);
			libBlockDiagram5.ImageIndex = 1;
			libBlockDiagram5.Save(directoryInfo.FullName + "\\" + "Nor" + ".lib");
			LibBlockDiagram libBlockDiagram6 = new LibBlockDiagram();
			libBlockDiagram6.Help = PLCSketch.Resources.ResStrings.HELP_XNOR;
			codeBlock = LogicGateBlock.CreateForLibrary(LogicGateBlock.GateTypes.XOR, true);
			libBlockDiagram6.AddBlock(codeBlock);
			libBlockDiagram6.ImageIndex = 1;
			libBlockDiagram6.Save(directoryInfo.FullName + "\\" + "XNor" + ".lib");
			LibBlockDiagram libBlockDiagram7 = new LibBlockDiagram();
			libBlockDiagram7.Help = PLCSketch.Resources.ResStrings.HELP_NOT;
			codeBlock = NotBitBlock.CreateForLibrary();
			libBlockDiagram7.AddBlock(codeBlock);
			libBlockDiagram7.ImageIndex = 1;
			libBlockDiagram7.Save(directoryInfo.FullName + "\\" + "Not" + ".lib");
		}
		/// <summary>
		/// Writes the JK, T and D flip-flops into "Flip Flop", the folder named in sort.txt, each
		/// with image 33.
		/// </summary>
		private static void CreateFlipFlops(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Flip Flop");
			directoryInfo.Create();
			// Flip-flops use a plain Diagram rather than LibBlockDiagram and set no Help, so these
			// .lib files carry only the block and the image index.
			Diagram diagram = new Diagram();
			CodeBlock codeBlock = FlipFlopJKBlock.CreateForLibrary();
			diagram.AddBlock(codeBlock);
			diagram.ImageIndex = 33;
			diagram.Save(directoryInfo.FullName + "\\" + "Flip Flop JK" + ".lib");
			Diagram diagram2 = new Diagram();
			codeBlock = FlipFlopTBlock.CreateForLibrary();
			diagram2.AddBlock(codeBlock);
			diagram2.ImageIndex = 33;
			diagram2.Save(directoryInfo.FullName + "\\" + "Flip Flop T" + ".lib");
			Diagram diagram3 = new Diagram();
			codeBlock = FlipFlopDBlock.CreateForLibrary();
			diagram3.AddBlock(codeBlock);
			diagram3.ImageIndex = 33;
			diagram3.Save(directoryInfo.FullName + "\\" + "Flip Flop D" + ".lib");
		}
		/// <summary>
		/// Writes three screen blocks into a "Schermate" folder. Like the flip-flops, each is a
		/// plain Diagram with no help text, and all three use image 47.
		/// </summary>
		private static void CreateStandAloneGPanel(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(parentdirectory.FullName + "\\Schermate");
			directoryInfo.Create();
			Diagram diagram = new Diagram();
			// The file names ("Variabili", "Orologio Calendario", "Scheduler") are fixed literals
			// and are independent of the block class names that produce them.
			CodeBlock codeBlock = Screen1Block.CreateForLibrary();
			diagram.AddBlock(codeBlock);
			diagram.ImageIndex = 47;
			diagram.Save(directoryInfo.FullName + "\\" + "Variabili" + ".lib");
			Diagram diagram2 = new Diagram();
			codeBlock = ScreenClockBlock.CreateForLibrary();
			diagram2.AddBlock(codeBlock);
			diagram2.ImageIndex = 47;
			diagram2.Save(directoryInfo.FullName + "\\" + "Orologio Calendario" + ".lib");
			Diagram diagram3 = new Diagram();
			codeBlock = Screen2Block.CreateForLibrary();
			diagram3.AddBlock(codeBlock);
			diagram3.ImageIndex = 47;
			diagram3.Save(directoryInfo.FullName + "\\" + "Scheduler" + ".lib");
		}
	}
}
