/*
 * Builds a block library on disk by creating folders under a given parent directory and saving one
 * single-block diagram per entry as a .lib file. CreateDDCWceVariables writes variable blocks for
 * each scalar pin type into "Variabili", array types into its "Array" subfolder and fixed-address
 * blocks into "Statiche", and writes a sort.txt in each of those three folders listing entry names
 * in the order they were added. CreateLogicGatesWce and CreateCastWce write gate and operator
 * entries, each with a resource help string and an image index, and write no sort file. The three
 * methods share no state; DirectoryInfo.Create also makes any missing parent folders, so the
 * parent path need not exist beforehand.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Specialized;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class Library
	{
		/// <summary>
		/// Each scalar entry is a fresh Diagram holding one VariableBlock whose only pin is an
		/// output named Y, saved as the pin type's text plus ".lib". The pin list p and the names
		/// collection are reused: p is cleared before every entry, and names is filled, written to
		/// a sort.txt, then cleared, once for each of the three folders.
		/// </summary>
		private static void CreateDDCWceVariables(DirectoryInfo parentdirectory)
		{
			// Create does nothing when the folder already exists, so running this again does not
			// fail at this step.
			DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\Variabili");
			dir.Create();

            VariableBlock myb;
            // Cleared before each new pin is added, so p[0] is always the pin built for the
            // current entry.
            ArrayList p = new ArrayList();
			// Collects entry names in creation order; each name equals the saved file name without
			// ".lib", and the list becomes sort.txt.
			StringCollection names = new StringCollection();

			RalroVio.Controls.Diagram d = new RalroVio.Controls.Diagram();
			string n;

			// The file name comes from Pin.TypeStrings indexed by the enum value, while the block
			// label "Bool?" is a separate literal; changing TypeStrings renames the file and its
			// sort.txt line together.
			string bit = Pin.TypeStrings[(int)Pin.Types.BIT];
			string boolout = "Bool?";

		
			p.Clear();
			// Every variable entry uses the same pin shape: name "Y", arguments true, 0 and 999,
			// the output kind, then FixAllocation true and HaveToConnect false on the next two
			// lines.
			p.Add(new Pin("Y",Pin.Types.BIT,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

			myb = new VariableBlock(boolout ,p);
			d.AddBlock(myb);
			d.ImageIndex = 4;		
			// Identifier is set to 1000 for the Bool and Byte entries; the later scalar entries
			// from UNSIGNED_BYTE onward leave it unset.
			myb.Identifier = 1000;
			// Path is the Variabili folder, a backslash, the type text and ".lib", for example
			// Variabili\<BIT text>.lib.
			d.Save(dir.FullName + "\\" + bit + ".lib");
			
			names.Add(bit);
			
			// A new Diagram per entry keeps each .lib holding exactly one block instead of
			// accumulating earlier ones.
			RalroVio.Controls.Diagram d1 = new RalroVio.Controls.Diagram();;
			n = Pin.TypeStrings[(int)Pin.Types.BYTE];
			string byteout = "VB?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.BYTE,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;
			
			myb = new VariableBlock(byteout,p);
			d1.AddBlock(myb);
			d1.ImageIndex = 5;
			myb.Identifier = 1000;
			d1.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d2 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.UNSIGNED_BYTE];
			// The unsigned byte entry gets the same "VB?" label as the signed one; only the pin
			// type, file name and ImageIndex 6 tell them apart.
			byteout = "VB?";
			p.Clear();
			p.Add(new Pin("Y",Pin.Types.UNSIGNED_BYTE,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;
			
			myb = new VariableBlock(byteout,p);
			d2.AddBlock(myb);
			d2.ImageIndex = 6;
			d2.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d3 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.WORD];
			string wordout = "VW?";
			p.Clear();
			p.Add(new Pin("Y",Pin.Types.WORD,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(wordout,p);
			d3.AddBlock(myb);
			d3.ImageIndex = 7;
			d3.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d4 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.UNSIGNED_WORD];
			// wordout is reassigned so the unsigned word block is labelled "VUW?" rather than the
			// "VW?" used above.
			wordout = "VUW?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.UNSIGNED_WORD,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(wordout,p);
			d4.AddBlock(myb);
			d4.ImageIndex = 8;
			d4.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d5 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.LONG];
			string longout = "VL?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.LONG,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(longout,p);
			d5.AddBlock(myb);
			d5.ImageIndex = 11;
			d5.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d6 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.UNSIGNED_LONG];
			// Same pattern as the word pair: the unsigned long reuses the longout variable with
			// the label "VUL?".
			longout = "VUL?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.UNSIGNED_LONG,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(longout,p);
			d6.AddBlock(myb);
			d6.ImageIndex = 12;
			d6.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);			

			RalroVio.Controls.Diagram d7 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.REAL];
			string realout = "VF?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.REAL,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(realout,p);
			d7.AddBlock(myb);
			d7.ImageIndex = 13;
			d7.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d8 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.POINTER];
			string pointerout = "P?";
			p.Clear();
			p.Add(new Pin("Y",Pin.Types.POINTER,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(pointerout,p);
			d8.AddBlock(myb);
			// Pointer, string and struct entries use image indexes 39, 40 and 41, outside the 4 to
			// 13 range used by the numeric types.
			d8.ImageIndex = 39;
			d8.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d9 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.STRING];
			string stringout = "BP?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.STRING,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(stringout,p);
			d9.AddBlock(myb);
			d9.ImageIndex = 40;
			d9.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);
			
			RalroVio.Controls.Diagram d10 = new RalroVio.Controls.Diagram(); ;
			n = Pin.TypeStrings[(int)Pin.Types.STRUCT];
			string structout = "Struct?";

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.STRUCT,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;


			
			myb = new VariableBlock(structout,p);
			d10.AddBlock(myb);
			d10.ImageIndex = 41;
			d10.Save(dir.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			StreamWriter sortfile = null;

			try
			{

				
				// Three inserts at position 0 end up in reverse call order: after Array, then
				// Condivise, then Statiche, the list starts Statiche, Condivise, Array, followed
				// by the eleven type names.
				names.Insert(0,"Array");
				names.Insert(0,"Condivise");
				names.Insert(0,"Statiche");

				// Any exception while creating or writing sort.txt is swallowed by the empty
				// catch, so the .lib files already saved stay in place and the method continues
				// with the Array folder.
				sortfile = new StreamWriter(dir.FullName + "\\sort.txt");
				foreach(string name in names)
				{
					sortfile.WriteLine(name);
				}
				sortfile.Flush();

			}
			catch
			{

			}
			finally
			{
				if(sortfile != null)
					sortfile.Close();
			}

			// Cleared so the Array folder's sort.txt lists only the array entries added below.
			names.Clear();

			// Array entries go in a subfolder of Variabili, matching the "Array" line placed in
			// the parent sort.txt.
			DirectoryInfo arr = new DirectoryInfo(dir.FullName + "\\Array");
			arr.Create();
            RalroVio.Controls.Diagram d11 = new RalroVio.Controls.Diagram();

			p.Clear();

			p.Add(new Pin("Y",Pin.Types.BYTE_ARRAY,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

            // Array file names come from Pin.GetTextType, not from Pin.TypeStrings as the scalar
            // entries above do.
            n = Pin.GetTextType(Pin.Types.BYTE_ARRAY);
            myb = new VariableBlock("Array?", p);

			d11.AddBlock(myb);
			d11.ImageIndex = 5;		
			myb.Identifier = 1000;

			d11.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			// The same diagram d11 and block are reused for the unsigned variant: p[0]'s Type and
			// the ImageIndex are changed and the diagram is saved again under the new name.
			n = Pin.GetTextType(Pin.Types.UNSIGNED_BYTE_ARRAY);

			d11.ImageIndex = 6;
			((Pin)p[0]).Type = Pin.Types.UNSIGNED_BYTE_ARRAY;

			d11.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d12 = new RalroVio.Controls.Diagram(); 
			n = Pin.GetTextType(Pin.Types.WORD_ARRAY);

			// A fresh pin list and diagram start the word pair, so the earlier byte array pin is
			// not carried over.
			p.Clear();
			p.Add(new Pin("Y",Pin.Types.WORD_ARRAY,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

            myb = new VariableBlock("Array?", p);

			d12.AddBlock(myb);
			d12.ImageIndex = 7;		
			myb.Identifier = 1000;

			d12.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			// As with the byte pair, the unsigned word array is produced by changing p[0].Type and
			// ImageIndex on d12 and saving a second file.
			n = Pin.GetTextType(Pin.Types.UNSIGNED_WORD_ARRAY);

			d12.ImageIndex = 8;
			((Pin)p[0]).Type = Pin.Types.UNSIGNED_WORD_ARRAY;

			d12.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

            RalroVio.Controls.Diagram d13 = new RalroVio.Controls.Diagram();
			n = Pin.GetTextType(Pin.Types.LONG_ARRAY);

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.LONG_ARRAY,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

            myb = new VariableBlock("Array?", p);

			d13.AddBlock(myb);
			d13.ImageIndex = 11;		
			myb.Identifier = 1000;

			d13.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			// Third signed and unsigned pair built the same way, with image indexes 11 and 12 as
			// in the scalar long entries.
			n = Pin.GetTextType(Pin.Types.UNSIGNED_LONG_ARRAY);

			d13.ImageIndex = 12;
			((Pin)p[0]).Type = Pin.Types.UNSIGNED_LONG_ARRAY;

			d13.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			RalroVio.Controls.Diagram d14 = new RalroVio.Controls.Diagram(); 
			// REAL_ARRAY has no unsigned pair and is saved only once.
			n = Pin.GetTextType(Pin.Types.REAL_ARRAY);

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.REAL_ARRAY,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

            myb = new VariableBlock("Array?", p);

			d14.AddBlock(myb);
			d14.ImageIndex = 13;		
			myb.Identifier = 1000;

			d14.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);



            RalroVio.Controls.Diagram d15 = new RalroVio.Controls.Diagram(); 

			// The struct array shares image index 41 with the scalar struct entry.
			n = Pin.GetTextType(Pin.Types.STRUCT_ARRAY);

			p.Clear();
			p.Add(new Pin("Y",Pin.Types.STRUCT_ARRAY,true,0,999,Pin.PinType.OUTUT));
			((Pin)p[0]).FixAllocation = true;
			((Pin)p[0]).HaveToConnect = false;

            myb = new VariableBlock("Array?", p);

			d15.AddBlock(myb);
			d15.ImageIndex = 41;		
			myb.Identifier = 1000;

			d15.Save(arr.FullName + "\\" + n + ".lib");
			
			names.Add(n);

			try
			{

				// Writes the seven array names in the order the files were saved; errors are
				// swallowed as above.
				sortfile = new StreamWriter(arr.FullName + "\\sort.txt");
				foreach(string name in names)
				{
					sortfile.WriteLine(name);
				}
				sortfile.Flush();

			}
			catch
			{

			}
			finally
			{
				if(sortfile != null)
					sortfile.Close();
			}


			// Cleared again so the Statiche sort.txt lists only the fixed-address entries.
			names.Clear();

			DirectoryInfo stat = new DirectoryInfo(dir.FullName + "\\Statiche");
			stat.Create();

            RalroVio.Controls.Diagram d16 = new RalroVio.Controls.Diagram(); ;

			// Static entries use literal display names instead of type text, and each block comes
			// from FixedCustomAddressBlock.CreateLibrary with that name passed in.
			n = "Bool";
			// The Bool entry's address string carries an extra ":0" part that the other static
			// entries' "000000H" does not.
			d16.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.BIT,n,"000000H:0",0,0,true));
			d16.ImageIndex = 4;

			// Here the name is added before saving; the order does not matter because names is
			// only read when sort.txt is written.
			names.Add(n);

			d16.Save(stat.FullName + "\\" + n + ".lib");


            RalroVio.Controls.Diagram d17 = new RalroVio.Controls.Diagram(); ;

			n = "Byte";
			d17.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.BYTE,n,"000000H",0,0,true));
			d17.ImageIndex = 5;

			names.Add(n);

			d17.Save(stat.FullName + "\\" + n+ ".lib");

            RalroVio.Controls.Diagram d18 = new RalroVio.Controls.Diagram(); ;

			n = "Signed Byte";
			// The entry named "Signed Byte" is built from Pin.Types.UNSIGNED_BYTE with image index
			// 6, the same type and index as the unsigned byte variable entry.
			d18.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UNSIGNED_BYTE,n,"000000H",0,0,true));
			d18.ImageIndex = 6;

			names.Add(n);

			d18.Save(stat.FullName + "\\" + n + ".lib");

            RalroVio.Controls.Diagram d19 = new RalroVio.Controls.Diagram(); ;

			n = "Short";
			d19.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.WORD,n,"000000H",0,0,true));
			d19.ImageIndex = 7;

			names.Add(n);

			d19.Save(stat.FullName + "\\" + n + ".lib");

            RalroVio.Controls.Diagram d20 = new RalroVio.Controls.Diagram(); ;

			n = "Unsigned Short";
			d20.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UNSIGNED_WORD,n,"000000H",0,0,true));
			d20.ImageIndex = 8;

			names.Add(n);

			d20.Save(stat.FullName + "\\" + n + ".lib");

            RalroVio.Controls.Diagram d21 = new RalroVio.Controls.Diagram(); ;

			n = "Long";
			d21.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.LONG,n,"000000H",0,0,true));
			d21.ImageIndex = 11;

			names.Add(n);

			d21.Save(stat.FullName + "\\" + n + ".lib");

            RalroVio.Controls.Diagram d22 = new RalroVio.Controls.Diagram(); ;

			n = "Unsigned Long";
			d22.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UNSIGNED_LONG,n,"000000H",0,0,true));
			d22.ImageIndex = 12;

			names.Add(n);

			d22.Save(stat.FullName + "\\" + n + ".lib");

            RalroVio.Controls.Diagram d23 = new RalroVio.Controls.Diagram(); ;

			n = "Float";
			d23.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.REAL,n,"000000H",0,0,true));
			d23.ImageIndex = 13;

			names.Add(n);

			d23.Save(stat.FullName + "\\" + n + ".lib");


			try
			{

				// Writes the eight static names in creation order, starting with Bool and ending
				// with Float.
				sortfile = new StreamWriter(stat.FullName + "\\sort.txt");
				foreach(string name in names)
				{
					sortfile.WriteLine(name);
				}
				sortfile.Flush();

			}
			catch
			{

			}
			finally
			{
				if(sortfile != null)
					sortfile.Close();
			}

		}

		/// <summary>
		/// Each gate entry is a LibBlockDiagram with a help text from ResStrings, one block and
		/// ImageIndex 1, saved in "Porte Logiche" under idname plus ".lib". CreateForLibrary's
		/// second argument is false for And, Or and Xor and true for Nand, Nor and XNor, so each
		/// negated gate is built from the same gate type as its plain one.
		/// </summary>
		private static void CreateLogicGatesWce(DirectoryInfo parentdirectory)
		{
			//Definizione cartelle
            DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\Porte Logiche");
            dir.Create();

			CodeBlock myb;

			string idname;

            LibBlockDiagram d1 = new LibBlockDiagram();

			idname = "And";
            d1.Help = PLCSketch.Resources.ResStrings.HELP_AND;
			myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.AND,false);
			d1.AddBlock(myb);
			d1.ImageIndex = 1;		
			d1.Save(dir.FullName + "\\" + idname + ".lib");


            LibBlockDiagram d2 = new LibBlockDiagram();
			idname = "Or";
            d2.Help = PLCSketch.Resources.ResStrings.HELP_OR;
			myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.OR,false);
			d2.AddBlock(myb);
			d2.ImageIndex = 1;		
			d2.Save(dir.FullName + "\\" + idname + ".lib");

            LibBlockDiagram d3 = new LibBlockDiagram();
			idname = "Xor";
            d3.Help = PLCSketch.Resources.ResStrings.HELP_XOR;
			myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.XOR,false);
			d3.AddBlock(myb);
			d3.ImageIndex = 1;		
			d3.Save(dir.FullName + "\\" + idname + ".lib");

            LibBlockDiagram d4 = new LibBlockDiagram();
            idname = "Nand";
            d4.Help = PLCSketch.Resources.ResStrings.HELP_NAND;
            // Nand is the AND gate type with the second argument true; Nor and XNor below pair OR
            // and XOR with true in the same way.
            myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.AND, true);
            d4.AddBlock(myb);
            d4.ImageIndex = 1;
            d4.Save(dir.FullName + "\\" + idname + ".lib");

            LibBlockDiagram d5 = new LibBlockDiagram();
			idname = "Nor";
            d5.Help = PLCSketch.Resources.ResStrings.HELP_NOR;
			myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.OR,true);
			d5.AddBlock(myb);
			d5.ImageIndex = 1;		
			d5.Save(dir.FullName + "\\" + idname + ".lib");

            LibBlockDiagram d6 = new LibBlockDiagram();
			idname = "XNor";
            d6.Help = PLCSketch.Resources.ResStrings.HELP_XNOR;
			myb = LogicGateBlockWce.CreateForLibrary(LogicGateBlockWce.GateTypes.XOR,true);
			d6.AddBlock(myb);
			d6.ImageIndex = 1;		
			d6.Save(dir.FullName + "\\" + idname + ".lib");

            LibBlockDiagram d7 = new LibBlockDiagram();
			idname = "Not";
            d7.Help = PLCSketch.Resources.ResStrings.HELP_NOT;
			// Not is built by NotBitBlockWce rather than by LogicGateBlockWce.
			myb = NotBitBlockWce.CreateForLibrary();
			d7.AddBlock(myb);
			d7.ImageIndex = 1;		
			d7.Save(dir.FullName + "\\" + idname + ".lib");

		}

        /// <summary>
        /// Creates "Operatori" with three subfolders, reassigning dirsub each time, so every entry
        /// is saved into whichever subfolder dirsub points to when its Save runs. All entries use
        /// ImageIndex 14 except the switch entry.
        /// </summary>
        private static void CreateCastWce(DirectoryInfo parentdirectory)
		{

            //Definizione cartelle
            DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\Operatori");
            dir.Create();

			DirectoryInfo dirsub = new DirectoryInfo(dir.FullName + "\\Cambiamento di Tipo");
			dirsub.Create();


            LibBlockDiagram d1 = new LibBlockDiagram();
			CodeBlockWce myb;
			string name;


			name = "Cambia Tipo";
            d1.Help = PLCSketch.Resources.ResStrings.HELP_CHANGETYPE;
			// myb is typed CodeBlockWce and holds both the type-change and move blocks; later
			// entries keep their blocks in variables of their own types.
			myb = PromoBlockWce.CreateForLibrary();
			d1.AddBlock(myb);
			d1.ImageIndex = 14;		
			d1.Save(dirsub.FullName + "\\" + name + ".lib");

			// Reassigning dirsub moves the following saves into Spostamenti; an entry placed
			// before this line would land in Cambiamento di Tipo.
			dirsub = new DirectoryInfo(dir.FullName + "\\Spostamenti");
			dirsub.Create();


            LibBlockDiagram d2 = new LibBlockDiagram();

			name = "Sposta";
            d2.Help = PLCSketch.Resources.ResStrings.HELP_MOVE;
			myb = MoveBlockWce.CreateForLibrary();
			d2.AddBlock(myb);
			d2.ImageIndex = 14;		
			d2.Save(dirsub.FullName + "\\" + name + ".lib");

            LibBlockDiagram d3 = new LibBlockDiagram();

			name = "Deviatore";
            d3.Help = PLCSketch.Resources.ResStrings.HELP_SWITCH;
			AnalogSwitchBlockWce hand = AnalogSwitchBlockWce.CreateForLibrary();
			d3.AddBlock(hand);
			// The switch entry uses image index 36 instead of the 14 shared by the other
			// operators.
			d3.ImageIndex = 36;		
			d3.Save(dirsub.FullName + "\\" + name + ".lib");


            LibBlockDiagram d4 = new LibBlockDiagram();

			name = "Sposta Bit";
            d4.Help = PLCSketch.Resources.ResStrings.HELP_MOVEBIT;
			MoveBitBlockWce spb = MoveBitBlockWce.CreateForLibrary();
			d4.AddBlock(spb);
			d4.ImageIndex = 14;		
			d4.Save(dirsub.FullName + "\\" + name + ".lib");

			// From here on, entries are saved in "Strutture e Tipi".
			dirsub = new DirectoryInfo(dir.FullName + "\\Strutture e Tipi");
			dirsub.Create();


            LibBlockDiagram d5 = new LibBlockDiagram();
			name = "Split Struttura";
            d5.Help = PLCSketch.Resources.ResStrings.HELP_SPLITSTRUCTURE;
			SplitStructureBlockWce split = SplitStructureBlockWce.CreateForLibrary();
			d5.AddBlock(split);
			d5.ImageIndex = 14;		
			d5.Save(dirsub.FullName + "\\" + name + ".lib");


            LibBlockDiagram d6 = new LibBlockDiagram();
			name = "Crea Struttura";
            d6.Help = PLCSketch.Resources.ResStrings.HELP_CREATESTRUCTURE;
			CreateStructureBlockWce cr = CreateStructureBlockWce.CreateForLibrary();
			d6.AddBlock(cr);
			d6.ImageIndex = 14;		
			d6.Save(dirsub.FullName + "\\" + name + ".lib");


            LibBlockDiagram d7 = new LibBlockDiagram();
			name = "Split Dato";
            // The "Split Dato" entry reuses the HELP_SPLITSTRUCTURE text, and "Crea Dato" below
            // reuses HELP_CREATESTRUCTURE, so each pair shows the same help.
            d7.Help = PLCSketch.Resources.ResStrings.HELP_SPLITSTRUCTURE;
			SplitDataBlockWce splitdata = SplitDataBlockWce.CreateForLibrary();
			d7.AddBlock(splitdata);
			d7.ImageIndex = 14;		
			d7.Save(dirsub.FullName + "\\" + name + ".lib");


            LibBlockDiagram d8 = new LibBlockDiagram();
			name = "Crea Dato";
            d8.Help = PLCSketch.Resources.ResStrings.HELP_CREATESTRUCTURE;
			CreateDataBlockWce cd = CreateDataBlockWce.CreateForLibrary();
			d8.AddBlock(cd);
			d8.ImageIndex = 14;		
			d8.Save(dirsub.FullName + "\\" + name + ".lib");

            LibBlockDiagram d9 = new LibBlockDiagram();
			name = "Split Byte";
            // The byte pair has help strings of its own, HELP_SPLITBYTE and HELP_CREATEBYTE.
            d9.Help = PLCSketch.Resources.ResStrings.HELP_SPLITBYTE;
			SplitByteBlockWce splitbyte = SplitByteBlockWce.CreateForLibrary();
			d9.AddBlock(splitbyte);
			d9.ImageIndex = 14;		
			d9.Save(dirsub.FullName + "\\" + name + ".lib");


            LibBlockDiagram d10 = new LibBlockDiagram();
			name = "Crea Byte";
            d10.Help = PLCSketch.Resources.ResStrings.HELP_CREATEBYTE;
			CreateByteBlockWce cb = CreateByteBlockWce.CreateForLibrary();
			d10.AddBlock(cb);
			d10.ImageIndex = 14;		
			d10.Save(dirsub.FullName + "\\" + name + ".lib");
		}
	}
}
