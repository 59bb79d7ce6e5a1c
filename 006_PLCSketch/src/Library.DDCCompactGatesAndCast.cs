/*
 * Builds part of the block library on disk. Each entry is one block placed in a fresh
 * LibBlockDiagram, which is given help text and an image index and then saved as a ".lib" file
 * named after the entry. One method writes the logic-gate entries into a "Porte Logiche" folder
 * under the given parent. The other writes split, type-change, move, builder and selector entries
 * into subfolders of "Operatori". Paths are joined with a literal backslash rather than
 * Path.Combine, so the layout assumes Windows separators.
 */
using System.Collections;
using System.IO;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using PLCSketch;
using PLCSketch.Resources;

namespace PLCSketch
{
	/// <summary>
	/// Factory for library blocks or compounds.
	/// </summary>
	public partial class Library
	{
		/// <summary>
		/// Writes seven entries in a fixed pattern. Adding a gate means repeating the same steps
		/// with a new file name, help string and block.
		/// </summary>
		private static void CreateLogicGatesDDCCompact(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directory = new DirectoryInfo(parentdirectory.FullName + "\\Porte Logiche");
			// DirectoryInfo.Create does nothing when the folder already exists, so calling this
			// method again over an existing library does not fail at this step.
			directory.Create();

			LibBlockDiagram diagram1 = new LibBlockDiagram();
			string libname = "And";
			diagram1.Help = ResStrings.HELP_AND;
			// The second argument is false for And, Or and Xor. Nand, Nor and XNor below reuse the
			// same three gate types and differ only by passing true.
			CodeBlock block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.AND, false);
			diagram1.AddBlock(block);
			diagram1.ImageIndex = 1;
			diagram1.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram2 = new LibBlockDiagram();
			libname = "Or";
			diagram2.Help = ResStrings.HELP_OR;
			block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.OR, false);
			diagram2.AddBlock(block);
			diagram2.ImageIndex = 1;
			diagram2.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram3 = new LibBlockDiagram();
			libname = "Xor";
			diagram3.Help = ResStrings.HELP_XOR;
			block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.XOR, false);
			diagram3.AddBlock(block);
			diagram3.ImageIndex = 1;
			diagram3.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram4 = new LibBlockDiagram();
			libname = "Nand";
			diagram4.Help = ResStrings.HELP_NAND;
			block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.AND, true);
			diagram4.AddBlock(block);
			diagram4.ImageIndex = 1;
			diagram4.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram5 = new LibBlockDiagram();
			libname = "Nor";
			diagram5.Help = ResStrings.HELP_NOR;
			block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.OR, true);
			diagram5.AddBlock(block);
			diagram5.ImageIndex = 1;
			diagram5.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram6 = new LibBlockDiagram();
			libname = "XNor";
			diagram6.Help = ResStrings.HELP_XNOR;
			block = LogicGateBlockDDCc.CreateForLibrary(LogicGateBlock.GateTypes.XOR, true);
			diagram6.AddBlock(block);
			diagram6.ImageIndex = 1;
			diagram6.Save(directory.FullName + "\\" + libname + ".lib");

			LibBlockDiagram diagram7 = new LibBlockDiagram();
			libname = "Not";
			diagram7.Help = ResStrings.HELP_NOT;
			// Not comes from its own block factory rather than from a gate type, but is saved the
			// same way as the gates.
			block = NotBitBlockDDCc.CreateForLibrary();
			diagram7.AddBlock(block);
			diagram7.ImageIndex = 1;
			diagram7.Save(directory.FullName + "\\" + libname + ".lib");
		}


		/// <summary>
		/// Creates the "Operatori" folder and its "Split", "Cambiamento di Tipo", "Spostamenti" and
		/// "Costruttori" subfolders, writing one .lib file per entry into them.
		/// </summary>
		private static void CreateCastDDCCompact(DirectoryInfo parentdirectory)
		{
			DirectoryInfo directory = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			directory.Create();


			DirectoryInfo split = new DirectoryInfo(directory.FullName + "\\Split");
			split.Create();

			LibBlockDiagram diagram7 = new LibBlockDiagram();
			string libname = "Split Struttura";
			diagram7.Help = ResStrings.HELP_SPLITSTRUCTURE;
			SplitStructureBlockc block = SplitStructureBlockc.CreateForLibrary();
			diagram7.AddBlock(block);
			diagram7.ImageIndex = 14;
			diagram7.Save(split.FullName + "\\" + libname + ".lib");

			// A new diagram replaces diagram7 after the first save, so the split-structure block
			// is not carried into the next file.
			diagram7 = new LibBlockDiagram();
			libname = "Split Unsigned Short";
			// Unlike the other entries, this block is assembled by hand: its shape, name and pins
			// are set after construction instead of coming from a CreateForLibrary factory.
			CastBlock cblock = new CastBlock(CastBlock.CastFunctions.SPLIT);
			diagram7.Help = ResStrings.HELP_SPLITSHORT;
			cblock.BlockShape = BlockShapes.Shape_9;
			cblock.Name = "Split?";
			// Assigning a new ArrayList discards any pins the constructor may have added, leaving
			// exactly the three pins added below.
			cblock.Pins = new ArrayList();
			// X is built with the boolean argument false while L and H use true. L and H share the
			// last value 2 and differ only in the fourth argument, 0 versus 1.
			cblock.Pins.Add(new Pin("X", Pin.Types.INT, false, 0, 0, Pin.PinType.Normal));
			cblock.Pins.Add(new Pin("L", Pin.Types.BOOL, true, 0, 2, Pin.PinType.Normal));
			cblock.Pins.Add(new Pin("H", Pin.Types.BOOL, true, 1, 2, Pin.PinType.Normal));
			diagram7.AddBlock(cblock);
			diagram7.ImageIndex = 15;
			diagram7.Save(split.FullName+"\\"+ libname +".lib");



			// This rebuilds the same "Operatori" path created at the top of the method, so no
			// Create call is needed before making the subfolder.
			directory = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			DirectoryInfo typecast = new DirectoryInfo(directory.FullName + "\\Cambiamento di Tipo");
			typecast.Create();

			LibBlockDiagram diagram5 = new LibBlockDiagram();
			libname = "Cambia Tipo";
			diagram5.Help = ResStrings.HELP_CHANGETYPE;
			PromoterBlockC pblock = PromoBlockC.CreateForLibrary();
			diagram5.AddBlock(pblock);
			diagram5.ImageIndex = 14;
			diagram5.Save(typecast.FullName+"\\"+libname+".lib");

			directory = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			DirectoryInfo move = new DirectoryInfo(directory.FullName + "\\Spostamenti");
			move.Create();

			LibBlockDiagram diagram6 = new LibBlockDiagram();
			libname = "Sposta";
			diagram6.Help = ResStrings.HELP_MOVE;
			MoveBlockC mblock = MoveBlockC.CreateForLibrary();
			diagram6.AddBlock(mblock);
			diagram6.ImageIndex = 14;
			diagram6.Save(move.FullName+"\\"+libname+".lib");

			LibBlockDiagram diagram6a = new LibBlockDiagram();
			libname = "Sposta Bit";
			diagram6a.Help = ResStrings.HELP_MOVEBIT;
			MoveBitBlockDDCc mblock2 = MoveBitBlockDDCc.CreateForLibrary();
			diagram6a.AddBlock(mblock2);
			diagram6a.ImageIndex = 14;
			diagram6a.Save(move.FullName + "\\" + libname + ".lib");



			// Sample Hold is saved into the "Spostamenti" folder next to the move entries, not
			// into a folder of its own.
			LibBlockDiagram sh = new LibBlockDiagram();
			libname = "Sample Hold";
			sh.Help = ResStrings.HELP_SH;
			SampleAndHoldBlockC shc = SampleAndHoldBlockC.CreateForLibrary();
			sh.AddBlock(shc);
			sh.ImageIndex = 14;
			sh.Save(move.FullName+"\\"+libname+".lib");


			directory = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			DirectoryInfo builder = new DirectoryInfo(directory.FullName + "\\Costruttori");
			builder.Create();

			LibBlockDiagram diagram7a = new LibBlockDiagram();
			libname = "Crea Struttura";
			diagram7a.Help = ResStrings.HELP_CREATESTRUCTURE;
			CreateStructureBlockc sblock = CreateStructureBlockc.CreateForLibrary();
			diagram7a.AddBlock(sblock);
			diagram7a.ImageIndex = 14;
			diagram7a.Save(builder.FullName+"\\"+libname+".lib");

			directory = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
			// This points at the same "Spostamenti" folder used above. Create succeeds even though
			// the folder already exists.
			move = new DirectoryInfo(directory.FullName + "\\Spostamenti");
			move.Create();

			LibBlockDiagram diagram8a = new LibBlockDiagram();
			libname = "Slicer";
			diagram8a.Help = ResStrings.HELP_SLICER;
			// The variable name follows the cblock naming, but it holds a SlicerBlockc and is
			// unrelated to the hand-built split block.
			SlicerBlockc cblock2 = SlicerBlockc.CreateForLibrary();
			diagram8a.AddBlock(cblock2);
			diagram8a.ImageIndex = 14;
			diagram8a.Save(move.FullName+"\\"+libname+".lib");

			LibBlockDiagram diagram8d = new LibBlockDiagram();
			libname = "Sposta";
			diagram8d.Help = ResStrings.HELP_MOVE;
			MoveBlockC mblock3 = MoveBlockC.CreateForLibrary();
			diagram8d.AddBlock(mblock3);
			diagram8d.ImageIndex = 14;
			diagram8d.Save(move.FullName+"\\"+libname+".lib");

			LibBlockDiagram diagram8e = new LibBlockDiagram();
			libname = "Deviatore";
			diagram8e.Help = ResStrings.HELP_SWITCH;
			// This entry and the two multiplex entries use image index 36, while the other
			// operator entries use 14 and the short split uses 15.
			AnalogSwitchBlockC shblock = AnalogSwitchBlockC.CreateForLibrary();
			diagram8e.AddBlock(shblock);
			diagram8e.ImageIndex = 36;
			diagram8e.Save(move.FullName+"\\"+libname+".lib");

			LibBlockDiagram diagram8f = new LibBlockDiagram();
			libname = "Multiplex";
			diagram8f.Help = ResStrings.HELP_MULTIPLEX;
			MultiplexBlockC mpblock = MultiplexBlockC.CreateForLibrary();
			diagram8f.AddBlock(mpblock);
			diagram8f.ImageIndex = 36;
			diagram8f.Save(move.FullName+"\\"+libname+".lib");

			LibBlockDiagram diagram8g = new LibBlockDiagram();
			libname = "Demultiplex";
			diagram8g.Help = ResStrings.HELP_DEMULTIPLEX;
			DemultiplexBlockC dmpblock = DemultiplexBlockC.CreateForLibrary();
			diagram8g.AddBlock(dmpblock);
			diagram8g.ImageIndex = 36;
			// Every file in this method ends up in one of the four subfolders of "Operatori"; none
			// is written directly into "Operatori" itself.
			diagram8g.Save(move.FullName + "\\" + libname + ".lib");
		}

	}

}
