/*
 * Generates the folder tree of fixed-address RTOS library files. It creates an RTOS folder under
 * the given parent, with Clock, Counters, Diagnostic, Digital Outputs, Events and Digital Inputs
 * subfolders. Each library file is a Diagram holding one FixedAddressBlock. The block's address is
 * a DDCWce base address plus an offset, and the file gets a ModuleImages icon before it is saved
 * as "<name>.lib". One StringCollection is reused across sections to collect names. Only Clock,
 * Events and Digital Inputs get a sort.txt, which lists those names one per line in the order they
 * were added.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Specialized;

namespace PLCSketch
{
	using RalroVio.Controls;

	#region class: Library
	public partial class Library
	#region empty
	{
		public static string LibraryFolder = "";
		/// <summary>
		/// The numbers are image indices stored in Diagram.ImageIndex, not positions. DO is 34
		/// although it is declared between DI (22) and Adder (23), so a new image needs an unused
		/// number rather than the next slot in the list.
		/// </summary>
		public enum ModuleImages
		{
			Group = 0,
			LogicGate = 1,
			Comparer = 2,
			Timer = 3,
			VarBit = 4,
			VarByte = 5,
			VarSByte = 6,
			VarShort = 7,
			VarUShort = 8,
			VarInt = 9,
			VarUInt = 10,
			VarLong = 11,
			VarULong = 12,
			VarFloat = 13,
			Cast = 14,
			Split = 15,
			Internal = 16,
			Text = 17,
			GroupIO = 18,
			GroupVar = 19,
			AI = 20,
			AO = 21,
			DI = 22,
			DO = 34,
			Adder = 23,
			Subtractor = 24,
			Multiplicator = 25,
			Divisor = 26,
			Counter = 27,
			Daily = 28,
			Table = 29,
			Average = 30,
			Inversion = 31,
			Regulator = 32,
			GenericModule = 33,
			Abs = 35,
			AnalogSwitch = 36,
			Compensator = 37,
			Inserter = 38,
			Pointer = 39,
			BoolPointer = 40,
			Structure = 41,
			DataLogger = 42,
			VarDateTime = 43,
			Message = 44,
			UserModules = 45,
			UserModule = 46,
			GPanel = 47,
			XI = 48,
			XO = 49,
			XDI = 50,
			XDO = 51
		}

		/// <summary>
		/// Icons of the fixed-address register blocks (Library.CreateLibrary): short registers and
		/// single bits, the same images as the matching variables.
		/// </summary>
		public enum BlockItemType
		{
			/// <summary>
			/// These members take their values from ModuleImages, so RegistroBit is 4 and Registro
			/// is 7. Renumbering VarBit or VarShort changes them too.
			/// </summary>
			RegistroBit = ModuleImages.VarBit,
			Registro = ModuleImages.VarShort
		}
		#endregion
		/// <summary>
		/// Every block follows the same four steps: new Diagram, AddBlock with
		/// FixedAddressBlock.CreateLibrary, set ImageIndex, then Save to
		/// "&lt;folder&gt;\&lt;filename&gt;.lib". The file name usually equals the block name, but
		/// SaveNV saves a block named "SaveNVRAM" and the clock files use "CLOCK" in the block
		/// name. For INT16 and BYTE blocks the argument after the address is 0; for BIT blocks it
		/// selects the bit. Failures in Create or Save propagate to the caller, unlike failures
		/// while writing sort.txt.
		/// </summary>
		private static void CreateDDCWceFix(DirectoryInfo parentdirectory)
		{
			// Create folder
			DirectoryInfo rtosdirectory = new DirectoryInfo(parentdirectory.FullName + "\\RTOS");
			// DirectoryInfo.Create does nothing when the folder already exists, so running this
			// again writes into the existing folders.
			rtosdirectory.Create();
			DirectoryInfo rtosclockdirectory;
			DirectoryInfo rtoscountersdirectory;
			DirectoryInfo rtosdiagnosticdirectory;
			DirectoryInfo rtosdigoutdirectory;
			DirectoryInfo rtoseventdirectory;
			DirectoryInfo rtosdiginpdirectory;
			
			// Create aliases
			DDCWce aliases = new DDCWce();
			
			// Clock
			// ========================================================================
			// Create sub folders
			rtosclockdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Clock");
			rtosclockdirectory.Create();
			// create libraries
			string filename;
			// Collects names in the order they will appear in a sort.txt. It is shared by all
			// sections, so it is emptied or replaced before each section whose list is written.
			StringCollection filesort = new StringCollection();
			// Milliseconds
			Diagram millisecondslib = new Diagram();
			filename = "Milliseconds";
			// The clock area is laid out by offset from ADDRESS_CLOCK: Year +0, Month +2, DayW +4
			// (a BYTE), Day +6, Hours +8, Minutes +10, Seconds +12 and Milliseconds +14.
			millisecondslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename,"Milliseconds", aliases.ADDRESS_CLOCK + 14, 0, true));
			millisecondslib.ImageIndex = (int)ModuleImages.VarUShort;
			// Milliseconds and Seconds are saved but never added to filesort, so the Clock
			// sort.txt starts at Minutes.
			millisecondslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Seconds
			Diagram secondslib = new Diagram();
			filename = "Seconds";
			secondslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename,"Seconds", aliases.ADDRESS_CLOCK + 12, 0, true));
			secondslib.ImageIndex = (int)ModuleImages.VarUShort;
			secondslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Minutes
			Diagram minuteslib = new Diagram();
			filename = "Minutes";
			minuteslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename,"Minutes", aliases.ADDRESS_CLOCK + 10, 0, true));
			minuteslib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			minuteslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Hours
			Diagram hoourslib = new Diagram();
			filename = "Hours";
			hoourslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename, "Hours", aliases.ADDRESS_CLOCK + 8,0, true));
			hoourslib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			hoourslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Day
			Diagram daylib = new Diagram();
			filename = "Day";
			daylib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename, "Day", aliases.ADDRESS_CLOCK + 6,0, true));
			daylib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			daylib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Month
			Diagram monthlib = new Diagram();
			filename = "Month";
			monthlib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename, "Month", aliases.ADDRESS_CLOCK + 2,0, true));
			monthlib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			monthlib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Year
			Diagram yearlib = new Diagram();
			filename = "Year";
			yearlib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename, "Year", aliases.ADDRESS_CLOCK, 0,true));
			yearlib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			yearlib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// DayW
			Diagram daywlib = new Diagram();
			filename = "DayW";
			daywlib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"DayW", aliases.ADDRESS_CLOCK + 4, 0, true));
			daywlib.ImageIndex = (int)ModuleImages.VarUShort;
			filesort.Add(filename);
			daywlib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// OnOnly1stCycleRun
			Diagram firstcyclelib = new Diagram();
			filename = "OnOnly1stCycleRun";
			// Both cycle flags are bits of the same byte, ADDRESS_TASKSTATE + 4: OnOnly1stCycleRun
			// is bit 3 and On2ndCycleRun is bit 4.
			firstcyclelib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "OnOnly1stCycleRun", aliases.ADDRESS_TASKSTATE + 4, 3, true));
			firstcyclelib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			firstcyclelib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// On2ndCycleRun
			Diagram secondcyclelib = new Diagram();
			filename = "On2ndCycleRun";
			secondcyclelib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "On2ndCycleRun", aliases.ADDRESS_TASKSTATE + 4, 4, true));
			secondcyclelib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			secondcyclelib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Clock 2 sec
			Diagram twosecslib = new Diagram();
			filename = "Clock 2sec";
			// Clock 2sec, 4sec and 8sec are bits 0, 1 and 2 of ADDRESS_CLOCK + 12, the same
			// address as Seconds. Clock 2day below is bit 0 of +6, the address of Day.
			twosecslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "CLOCK 2sec", aliases.ADDRESS_CLOCK + 12, 0, true));
			twosecslib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			twosecslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Clock 4 sec
			Diagram foursecslib = new Diagram();
			filename = "Clock 4sec";
			foursecslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "CLOCK 4sec", aliases.ADDRESS_CLOCK + 12, 1, true));
			foursecslib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			foursecslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Clock 8 sec
			Diagram eightsecslib = new Diagram();
			filename = "Clock 8sec";
			eightsecslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "CLOCK 8sec", aliases.ADDRESS_CLOCK + 12, 2, true));
			eightsecslib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			eightsecslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Clock 2 days
			Diagram twodayslib = new Diagram();
			filename = "Clock 2day";
			twodayslib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename, "CLOCK 2day", aliases.ADDRESS_CLOCK + 6, 0, true));
			twodayslib.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			twodayslib.Save(rtosclockdirectory.FullName + "\\" + filename + ".lib");
			// Sort order
			StreamWriter writer = null;
			// Each collected name goes on its own line. Any exception is swallowed, so a failed
			// write leaves sort.txt missing or partial without stopping the rest of the
			// generation. The finally block closes the writer whenever it was opened.
			try
			{
				writer = new StreamWriter(rtosclockdirectory.FullName + "\\sort.txt");

				foreach (string folder in filesort)
				{
					writer.WriteLine(folder);
				}
				
				writer.Flush();
			}
			catch
			{
			}
			finally
			{
				if (writer!=null)
					writer.Close();
			}
			
			// Counters
			// ========================================================================
			// Create sub folders
			filesort.Clear();
			rtoscountersdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Counters");
			rtoscountersdirectory.Create();
			// create libraries
			for (byte cnt = 0; cnt < 8; cnt++)
			{
				Diagram countlib = new Diagram();
				// The bit number and the name come from the same counter. For example, cnt 0 gives
				// Math.Pow(2, 1) = 2, so "Clock 2 Cycles" reads bit 0 of ADDRESS_TASKSTATE. cnt 7
				// gives "Clock 256 Cycles" on bit 7.
				filename = "Clock " + Math.Pow(2, (byte)(cnt + 1)).ToString() + " Cycles";
				countlib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename,"Clock " + Math.Pow(2, (byte)(cnt + 1)).ToString() + " Cycles", aliases.ADDRESS_TASKSTATE, cnt, true));
				countlib.ImageIndex = (int)ModuleImages.VarBit;
				filesort.Add(filename);
				countlib.Save(rtoscountersdirectory.FullName + "\\" + filename + ".lib");
			}
			// CyclesCounter8
			Diagram counterlib8 = new Diagram();
			filename = "CyclesCounter8";
			// CyclesCounter8, 16 and 32 all start at ADDRESS_TASKSTATE, the byte that holds the
			// eight cycle-clock bits above. They read it as BYTE, INT16 and INT32 respectively.
			counterlib8.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"CyclesCounter8", aliases.ADDRESS_TASKSTATE, 0, true));
			counterlib8.ImageIndex = (int)ModuleImages.VarByte;
			counterlib8.Save(rtoscountersdirectory.FullName + "\\" + filename + ".lib");
			// CyclesCounter16
			Diagram counterlib16 = new Diagram();
			filename = "CyclesCounter16";
			counterlib16.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT16, filename,"CyclesCounter16", aliases.ADDRESS_TASKSTATE, 0, true));
			counterlib16.ImageIndex = (int)ModuleImages.VarUShort;
			counterlib16.Save(rtoscountersdirectory.FullName + "\\" + filename + ".lib");
			// CyclesCounter32
			Diagram counterlib32 = new Diagram();
			filename = "CyclesCounter32";
			counterlib32.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INT32, filename,"CyclesCounter32", aliases.ADDRESS_TASKSTATE, 0, true));
			counterlib32.ImageIndex = (int)ModuleImages.VarULong;
			counterlib32.Save(rtoscountersdirectory.FullName + "\\" + filename + ".lib");
			
			// Diagnostic
			// ========================================================================
			// Create sub folders
			rtosdiagnosticdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Diagnostic");
			rtosdiagnosticdirectory.Create();
			// create libraries
			// D1
			Diagram diag1 = new Diagram();
			filename = "D1";
			// D1 to D4 are consecutive bytes at ADDRESS_TASKSTATE + 8 through + 11.
			diag1.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"D1", aliases.ADDRESS_TASKSTATE + 8, 0, true));
			diag1.ImageIndex = (int)ModuleImages.VarByte;
			diag1.Save(rtosdiagnosticdirectory.FullName + "\\" + filename + ".lib");
			// D2
			Diagram diag2 = new Diagram();
			filename = "D2";
			diag2.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"D2", aliases.ADDRESS_TASKSTATE + 9, 0, true));
			diag2.ImageIndex = (int)ModuleImages.VarByte;
			diag2.Save(rtosdiagnosticdirectory.FullName + "\\" + filename + ".lib");
			// D3
			Diagram diag3 = new Diagram();
			filename = "D3";
			diag3.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"D3", aliases.ADDRESS_TASKSTATE + 10, 0, true));
			diag3.ImageIndex = (int)ModuleImages.VarByte;
			diag3.Save(rtosdiagnosticdirectory.FullName + "\\" + filename + ".lib");
			// D4
			Diagram diag4 = new Diagram();
			filename = "D4";
			diag4.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"D4", aliases.ADDRESS_TASKSTATE + 11, 0, true));
			diag4.ImageIndex = (int)ModuleImages.VarByte;
			diag4.Save(rtosdiagnosticdirectory.FullName + "\\" + filename + ".lib");
			// SAVENV
			Diagram diagnv = new Diagram();
			filename = "SaveNV";
			// SaveNV is bit 5 of PROGRAM_START_ADDRESS. Its last argument is false, as it is for
			// the DO and EV blocks, while the other blocks pass true.
			diagnv.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BIT, filename,"SaveNVRAM", aliases.PROGRAM_START_ADDRESS, 5,false));
			diagnv.ImageIndex = (int)ModuleImages.VarBit;
			filesort.Add(filename);
			diagnv.Save(rtosdiagnosticdirectory.FullName + "\\" + filename + ".lib");
			
			// Digital Outputs
			// ========================================================================
			// Create sub folders
			rtosdigoutdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Digital Outputs");
			rtosdigoutdirectory.Create();
			// create libraries
			filesort.Clear();
			for (byte dip = 0; dip < 16; dip++)
			{
				Diagram dilib = new Diagram();
				
				// Each file covers one byte and is named after eight numbers counted from 1. dip 0
				// gives "DO1_8" at DOAREA_ADDRESS + 0, and dip 15 gives "DO121_128" at + 15.
				filename = "DO" + Convert.ToString(1 + (8 * dip)) + "_" + Convert.ToString(8 + (8 * dip));
				dilib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"DO" + Convert.ToString(1 + (8 * dip)) + "_" + Convert.ToString(8 + (8 * dip)), aliases.DOAREA_ADDRESS + dip, 0,false));
				dilib.ImageIndex = (int)ModuleImages.VarByte;
				filesort.Add(filename);
				dilib.Save(rtosdigoutdirectory.FullName + "\\" + filename + ".lib");
			}
			
			// Events
			// ========================================================================
			// Create sub folders
			rtoseventdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Events");
			rtoseventdirectory.Create();
			// create libraries
			filesort = new StringCollection();
			for (byte ovp = 0; ovp < 8; ovp++)
			{
				Diagram ovlib = new Diagram();
				// ovp runs from 0 to 7, producing "EV1_8" at ALARMSAREA_ADDRESS + 0 through
				// "EV57_64" at + 7.
				filename = "EV" + Convert.ToString(1 + (8 * ovp)) + "_" + Convert.ToString(8 + (8 * ovp));
				ovlib.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"EV" + Convert.ToString(1 + (8 * ovp)) + "_" + Convert.ToString(8 + (8 * ovp)), aliases.ALARMSAREA_ADDRESS + ovp, 0,false));
				ovlib.ImageIndex = (int)ModuleImages.VarByte;
				filesort.Add(filename);
				ovlib.Save(rtoseventdirectory.FullName + "\\" + filename + ".lib");
			}

			writer = null;
			try
			{
				// This write follows the same rules as the Clock sort.txt: errors are swallowed
				// and the writer is closed in finally.
				writer = new StreamWriter(rtoseventdirectory.FullName + "\\sort.txt");

				foreach (string folder in filesort)
				{
					writer.WriteLine(folder);
				}

				writer.Flush();
			}
			catch
			{
			}
			finally
			{
				if (writer!=null)
					writer.Close();
			}

			// Digital Inputs
			// ========================================================================
			// Create sub folders
			filesort.Clear();
			rtosdiginpdirectory = new DirectoryInfo(rtosdirectory.FullName + "\\Digital Inputs");
			rtosdiginpdirectory.Create();
			// create libraries
			for (byte dir = 0; dir < 16; dir++)
			{
				Diagram dilibr = new Diagram();
				
				// The naming is the same as for DO: dir 0 gives "DI1_8" at DIAREA_ADDRESS + 0, and
				// dir 15 gives "DI121_128". The last argument is true here, unlike DO.
				filename = "DI"+Convert.ToString(1 + (8 * dir)) + "_" + Convert.ToString(8 + (8 * dir));
				dilibr.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, filename,"DI" + Convert.ToString(1 + (8 * dir)) + "_" + Convert.ToString(8 + (8 * dir)), aliases.DIAREA_ADDRESS + dir, 0,true));
				dilibr.ImageIndex = (int)ModuleImages.VarByte;
				filesort.Add(filename);
				dilibr.Save(rtosdiginpdirectory.FullName + "\\" + filename + ".lib");
			}

			writer = null;
			try
			{
				writer = new StreamWriter(rtosdiginpdirectory.FullName + "\\sort.txt");

				foreach (string folder in filesort)
				{
					writer.WriteLine(folder);
				}

				writer.Flush();
			}
			catch
			{
			}
			finally
			{
				if (writer!=null)
					writer.Close();
			}
		}
	}
	#endregion
}
