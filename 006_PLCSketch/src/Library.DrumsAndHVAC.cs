/*
 * Builds part of the on-disk block library by writing one ".lib" file for each block into category
 * folders under a given parent directory. Each private static method makes its folder or folders,
 * then repeats one pattern per block: create a LibBlockDiagram, set its help text and image index,
 * add the one block returned by that block type's CreateForLibrary factory, and save it as
 * "<name>.lib". The table-handling methods also write a sort.txt in each folder that lists the
 * saved names in creation order. The StandAlone variants build blocks from the SA block classes
 * and use the same folder names as their counterparts. The methods share no fields, so they can be
 * called in any order.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using RalroVio.Controls;
using PLCSketch.Resources;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for Library.
	/// </summary>
	/// <remarks>
	/// Representation of the block library.
	/// </remarks>
	public partial class Library
	{
		/// <summary>
		/// Builds the "Manipolazione Tabelle" folder with two subfolders. "Memory" holds four
		/// MoveDataBlock entries and "Array" holds eight MoveData1Block entries, and each subfolder
		/// gets its own sort.txt.
		/// </summary>
		private static void CreateDrums(DirectoryInfo parentdirectory)
		{
			// Collects each saved file name without its ".lib" extension, in save order, so that
			// sort.txt can list the entries in the same order.
			StringCollection files = new StringCollection();
			string filename;
			LibBlockDiagram lib;
			DirectoryInfo directory;
			CodeBlock block;

			// the drums blocks

			directory = new DirectoryInfo(parentdirectory.FullName + @"\Manipolazione Tabelle");
			// DirectoryInfo.Create also creates any missing parent directories, and it does
			// nothing if the folder already exists, so this method can be run again over an
			// existing tree.
			directory.Create();

			// Memory

			DirectoryInfo directory1 = new DirectoryInfo(directory.FullName + @"\Memory");
			directory1.Create();

			// Each entry gets a new diagram, so no block carries over from one .lib file to the
			// next.
			lib = new LibBlockDiagram();
			// The resource string is used both as the file name on disk and as the line written to
			// sort.txt, so changing it renames the file and its sort entry together.
			filename = App.Resources.GetString("BLOCK_MOVEDATA_02");
			lib.Help = ResStrings.HELP_TABLESEQUENCER;
			block = MoveDataBlock.CreateForLibrary(MoveDataBlock.MoveDataTypes.TABLESEQUENCER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			// Paths are joined with a literal backslash, so this layout assumes Windows-style
			// separators.
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			// The name is added only after Save returns. If Save throws, the exception leaves this
			// method before any sort.txt is written.
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA_03");
			lib.Help = ResStrings.HELP_TABLEFILLER;
			block = MoveDataBlock.CreateForLibrary(MoveDataBlock.MoveDataTypes.FILLER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA_00");
			lib.Help = ResStrings.HELP_TABLEMOVE;
			block = MoveDataBlock.CreateForLibrary(MoveDataBlock.MoveDataTypes.MOVE);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA_01");
			lib.Help = ResStrings.HELP_TABLEMOVECLOCKED;
			block = MoveDataBlock.CreateForLibrary(MoveDataBlock.MoveDataTypes.MOVECLOCKED);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			// Declared outside the try so that the finally block can close the writer no matter
			// where the try stops.
			StreamWriter sw = null;

			try
			{
				// The StreamWriter(string) constructor creates sort.txt or overwrites an existing
				// one. With the four names above, the file gets four lines in the order
				// TABLESEQUENCER, FILLER, MOVE, MOVECLOCKED.
				sw = new StreamWriter(directory1.FullName + @"\sort.txt");

				foreach (string item in files)
				{
					sw.WriteLine(item);
				}

				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				// The null check covers the case where the constructor itself threw. The empty
				// catch above swallows any write failure, so the method goes on to the Array
				// folder and the .lib files already saved stay in place.
				if(sw != null)
				{
					sw.Close();
				}
			}

			// The same collection is reused for the Array folder. Without this Clear, the Array
			// sort.txt would also list the four Memory names.
			files.Clear();

			// Array

			directory1 = new DirectoryInfo(directory.FullName + @"\Array");
			// The Array subfolder uses MoveData1Block, which offers more types than the Memory
			// set. SELECTOR, SELECTORCLOCKED, COMPRESSOR and SLICER appear only here.
			directory1.Create();

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_TABLESEQUENCER");
			lib.Help = ResStrings.HELP_TABLESEQUENCER;
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.TABLESEQUENCER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_FILLER");
			lib.Help = ResStrings.HELP_TABLEFILLER;
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.FILLER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_MOVE");
			lib.Help = ResStrings.HELP_TABLEMOVE;
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.MOVE);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_MOVECLOCKED");
			// Here the block is created before Help is set, the reverse of the entries above. The
			// two steps are independent, and the saved result is built from the same calls.
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.MOVECLOCKED);
			lib.Help = ResStrings.HELP_TABLEMOVECLOCKED;
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_SELECTOR");
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.SELECTOR);
			lib.Help = ResStrings.HELP_TABLESELECTOR;
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_SELECTORCLOCKED");
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.SELECTORCLOCKED);
			lib.Help = ResStrings.HELP_TABLESELECTORCLOCKED;
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_COMPRESSOR");
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.COMPRESSOR);
			lib.Help = ResStrings.HELP_TABLECOMPRESSOR;
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_SLICER");
			block = MoveData1Block.CreateForLibrary(MoveData1Block.MoveDataTypes.SLICER);
			lib.Help = ResStrings.HELP_TABLESLICER;
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory1.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			// Resets the variable before the second write. If the new StreamWriter constructor
			// throws, the finally block then sees null and does not try to close the writer that
			// was already closed for the Memory folder.
			sw = null;

			try
			{
				// Overwrites or creates the Array folder's own sort.txt with the eight names, in
				// the order they were added above.
				sw = new StreamWriter(directory1.FullName + @"\sort.txt");

				foreach (string item in files)
				{
					sw.WriteLine(item);
				}

				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				if(sw != null)
				{
					sw.Close();
				}
			}

			files.Clear();
		}

		/// <summary>
		/// Stand-alone version of the table folder. It writes five MoveDataBlockSA entries directly
		/// into "Manipolazione Tabelle", with no Memory or Array subfolder, followed by a single
		/// sort.txt.
		/// </summary>
		private static void CreateDrumsStandAlone(DirectoryInfo parentdirectory)
		{
			StringCollection files = new StringCollection();
			string filename;
			LibBlockDiagram lib;
			DirectoryInfo directory;
			CodeBlock block;

			// the drums blocks

			directory = new DirectoryInfo(parentdirectory.FullName + @"\Manipolazione Tabelle");
			directory.Create();

			// Reuses the BLOCK_MOVEDATA1_* resource keys from the Array set, so these files have
			// the same names as the Array entries. They land in a different folder, so they do not
			// share paths.
			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_TABLESEQUENCER");
			lib.Help = ResStrings.HELP_TABLESEQUENCER;
			block = MoveDataBlockSA.CreateForLibrary(MoveDataBlockSA.MoveDataTypes.TABLESEQUENCER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_FILLER");
			lib.Help = ResStrings.HELP_TABLEFILLER;
			block = MoveDataBlockSA.CreateForLibrary(MoveDataBlockSA.MoveDataTypes.FILLER);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_MOVE");
			lib.Help = ResStrings.HELP_TABLEMOVE;
			block = MoveDataBlockSA.CreateForLibrary(MoveDataBlockSA.MoveDataTypes.MOVE);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_MOVECLOCKED");
			lib.Help = ResStrings.HELP_TABLEMOVECLOCKED;
			block = MoveDataBlockSA.CreateForLibrary(MoveDataBlockSA.MoveDataTypes.MOVECLOCKED);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			lib = new LibBlockDiagram();
			// MOVECLOCKEDONE appears only in this stand-alone set and has its own help string.
			filename = App.Resources.GetString("BLOCK_MOVEDATA1_MOVECLOCKEDONE");
			lib.Help = ResStrings.HELP_TABLEMOVECLOCKEDDONE;
			block = MoveDataBlockSA.CreateForLibrary(MoveDataBlockSA.MoveDataTypes.MOVECLOCKEDONE);
			lib.AddBlock(block);
			lib.ImageIndex = 29;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
			files.Add(filename);

			StreamWriter sw = null;

			try
			{
				// The sort.txt here sits in the "Manipolazione Tabelle" folder itself and lists
				// five names in the order they were saved.
				sw = new StreamWriter(directory.FullName + @"\sort.txt");

				foreach (string item in files)
				{
					sw.WriteLine(item);
				}

				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				if(sw != null)
				{
					sw.Close();
				}
			}

			files.Clear();
		}

		/// <summary>
		/// Writes eight HVAC blocks into the "HVAC" folder. The file names are literal strings, not
		/// resource lookups, and no sort.txt is written, so this folder has no explicit ordering
		/// file.
		/// </summary>
		private static void CreateHVAC(DirectoryInfo parentdirectory)
		{
			LibBlockDiagram lib;
			DirectoryInfo directory;
			CodeBlock block;
			string filename;

			directory = new DirectoryInfo(parentdirectory.FullName + @"\HVAC");
			directory.Create();

			// Enthalpy

			lib = new LibBlockDiagram();
			// The literal file name is also the name the entry is saved under. Any name change has
			// to be made here and in the stand-alone variant, which reuses several of these names.
			filename ="Modulo Entalpico";
			lib.Help = ResStrings.HELP_ENTHALPY;
			block = EnthalpyBlock.CreateForLibrary();
			lib.AddBlock(block);
			// Image indexes are shared within a group: both controller entries use 32, and the
			// inserter and pump entries all use 38.
			lib.ImageIndex = 33;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// PID

			lib = new LibBlockDiagram();
			filename ="Regolatore PID";
			lib.Help = ResStrings.HELP_PID;
			block = PIDBlock.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 32;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// ROnOff

			lib = new LibBlockDiagram();
			filename ="Regolatore On Off";
			lib.Help = ResStrings.HELP_REGONOFF;
			block = ROnOffBlock.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 32;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Compensator

			lib = new LibBlockDiagram();
			filename ="Compensatore";
			lib.Help = ResStrings.HELP_COMPENSATOR;
			block = CompensatorBlock.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 37;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Inserter
			
			lib = new LibBlockDiagram();
			filename ="Inseritore con Termico";
			lib.Help = ResStrings.HELP_INSERTERT;
			block = Inserter1Block.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
					
			lib = new LibBlockDiagram();
			filename ="Inseritore con Consensi";
			lib.Help = ResStrings.HELP_INSERTERFC;
			block = Inserter2Block.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Pumps
			
			lib = new LibBlockDiagram();
			filename ="Scambio Pompe Termico";
			lib.Help = ResStrings.HELP_PUMPST;
			block = Pumps1Block.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
					
			lib = new LibBlockDiagram();
			filename ="Scambio Pompe Consensi";
			lib.Help = ResStrings.HELP_PUMPSFC;
			block = Pumps2Block.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
		}

		/// <summary>
		/// Stand-alone HVAC set. It has no enthalpy entry, and its PI entry uses PIDBlockSA. It
		/// writes to the same "HVAC" folder name and uses six of the same file names as CreateHVAC,
		/// so running both against one parent directory targets the same paths for those six
		/// entries.
		/// </summary>
		private static void CreateHVACStandAlone(DirectoryInfo parentdirectory)
		{
			LibBlockDiagram lib;
			DirectoryInfo directory;
			CodeBlock block;
			string filename;

			directory = new DirectoryInfo(parentdirectory.FullName + @"\HVAC");
			directory.Create();

			// PI

			lib = new LibBlockDiagram();
			// This entry reuses the PID help string even though the file name differs from the one
			// CreateHVAC uses.
			filename ="Regolatore PI";
			lib.Help = ResStrings.HELP_PID;
			block = PIDBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 32;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// ROnOff

			lib = new LibBlockDiagram();
			filename ="Regolatore On Off";
			lib.Help = ResStrings.HELP_REGONOFF;
			block = ROnOffBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 32;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Compensator

			lib = new LibBlockDiagram();
			filename ="Compensatore";
			lib.Help = ResStrings.HELP_COMPENSATOR;
			block = CompensatorBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 37;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Inserter
			
			lib = new LibBlockDiagram();
			filename ="Inseritore con Termico";
			lib.Help = ResStrings.HELP_INSERTERT;
			block = Inserter1BlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
					
			lib = new LibBlockDiagram();
			filename ="Inseritore con Consensi";
			lib.Help = ResStrings.HELP_INSERTERFC;
			block = Inserter2BlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");

			// Pumps
			
			lib = new LibBlockDiagram();
			filename ="Scambio Pompe Termico";
			lib.Help = ResStrings.HELP_PUMPST;
			block = Pumps1BlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
					
			lib = new LibBlockDiagram();
			filename ="Scambio Pompe Consensi";
			lib.Help = ResStrings.HELP_PUMPSFC;
			block = Pumps2BlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 38;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
		}

		/// <summary>
		/// Writes a single data-logger entry into "DataLoggers".
		/// </summary>
		private static void CreateDataLogger(DirectoryInfo parentdirectory)
		{
			Diagram lib;
			DirectoryInfo directory;
			CodeBlock block;
			string filename;

			directory = new DirectoryInfo(parentdirectory.FullName + @"\DataLoggers");
			directory.Create();

			// Uses a plain Diagram rather than a LibBlockDiagram and sets no help text. Only the
			// block and the image index are stored before saving.
			lib = new Diagram();
			filename ="Data Logger";
			block = DataLoggerBlock.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 42;
			lib.Save(directory.FullName + @"\" + filename + ".lib");
		}

		/// <summary>
		/// Builds the stand-alone math folders under "Calcolo". Comparison blocks go into
		/// "Confronto", arithmetic blocks into a nested "Calcolo" folder, and bitwise blocks into
		/// "Bit a Bit". No sort.txt is written for any of them.
		/// </summary>
		private static void CreateMathematicStandAlone(DirectoryInfo parentdirectory)
		{
			LibBlockDiagram lib;
			DirectoryInfo directory, directory2;
			CodeBlock block;
			Diagram diagram;
			string filename;

			directory = new DirectoryInfo(parentdirectory.FullName + @"\Calcolo");
			directory.Create();

			// The directory2 variable is pointed at each subfolder in turn. Each entry is saved
			// into whichever subfolder it was last assigned, so entries must stay below the
			// assignment for their group.
			directory2 = new DirectoryInfo(directory.FullName + @"\Confronto");
			directory2.Create();

			// Comaparator

			lib = new LibBlockDiagram();
			filename ="Comparatore";
			lib.Help = ResStrings.HELP_COMPARATOR;
			block = ComparerBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 2;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			// MinMax

			lib = new LibBlockDiagram();
			filename ="Minimo Massimo";
			lib.Help = ResStrings.HELP_MINMAX;
			block = MinMaxBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 2;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			// Calc

			directory2 = new DirectoryInfo(directory.FullName + @"\Calcolo");
			directory2.Create();

			lib = new LibBlockDiagram();
			filename ="Sommatore";
			lib.Help = ResStrings.HELP_ADD;
			block = AddBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 23;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			// This entry uses the Diagram-typed variable and sets no help text. It is still
			// created as a LibBlockDiagram, so it is saved like the entries around it.
			diagram = new LibBlockDiagram();
			filename ="Sottrattore";
			block = SubBlockSA.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 24;
			diagram.Save(directory2.FullName + @"\" + filename + ".lib");


			lib = new LibBlockDiagram();
			filename ="Moltiplicatore";
			lib.Help = ResStrings.HELP_MUL;
			block = MulBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 25;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			lib = new LibBlockDiagram();
			filename ="Divisore";
			lib.Help = ResStrings.HELP_DIV;
			block = DivBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 26;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			lib = new LibBlockDiagram();
			filename ="Mediatore";
			lib.Help = ResStrings.HELP_AVG;
			block = AVGBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 30;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			lib = new LibBlockDiagram();
			filename ="Cambia Segno";
			lib.Help = ResStrings.HELP_CHANGESIGN;
			block = ChangeBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 31;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			lib = new LibBlockDiagram();
			filename ="Valore Assoluto";
			lib.Help = ResStrings.HELP_ABS;
			block = ABSBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 35;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			// bit2bit

			directory2 = new DirectoryInfo(directory.FullName + @"\Bit a Bit");
			directory2.Create();

			lib = new LibBlockDiagram();
			filename ="Operatore Logico";
			lib.Help = ResStrings.HELP_LOGICBIT;
			block = OPLBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 1;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");

			lib = new LibBlockDiagram();
			filename ="Complemento";
			lib.Help = ResStrings.HELP_NOTBIT;
			block = InvertBlockSA.CreateForLibrary();
			lib.AddBlock(block);
			lib.ImageIndex = 1;
			lib.Save(directory2.FullName + @"\" + filename + ".lib");
		}
	}
}
