/*
 * Builds a block library on disk as a tree of folders holding ".lib" files, plus "sort.txt" files
 * that list the order of entries. CreateLibraryDDCCompact is the entry point: it calls the
 * per-category creators with the same parent folder and then writes the root sort file. Each
 * creator makes its folder with DirectoryInfo.Create and repeats one pattern for every entry: a
 * new diagram, a single preconfigured block, an image index, sometimes a help text, then a save to
 * "<name>.lib". The variables and communication creators also collect the entry names in a
 * StringCollection and write them to their folder's sort file. Errors while writing a sort file
 * are caught and dropped, so library creation carries on without that file.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Specialized;
using RalroVio;
using RalroVio.Controls;
using PLCSketch.Resources;


namespace PLCSketch
{
	public partial class Library
	{
		/// <summary>
		/// Create all library directory
		/// </summary>
		/// <param name="parentdirectory">The library parent directory</param>
		static void CreateLibraryDDCCompact(DirectoryInfo parentdirectory)
		{
            
			// Create directories
			CreateVariablesDDCCompact(parentdirectory);
            CreateLogicGatesDDCCompact(parentdirectory);
			CreateFixDDCCompact(parentdirectory);
			CreateCastDDCCompact(parentdirectory);
			CreateComDDCCompact(parentdirectory);
			CreateMathematicsCompact(parentdirectory);
			CreateHVACCompact(parentdirectory);
			CreateTimersCompact(parentdirectory);
			CreateFlipFlopsDDCCompact(parentdirectory);
			CreateDrumsDDCCompact(parentdirectory);

			// Add directory to the menu
			StreamWriter r = null;
			try
			{
				// The path comes from the string form of parentdirectory rather than FullName,
				// which the other creators use. The StreamWriter(string) constructor overwrites
				// any existing sort.txt, so repeated runs do not pile up lines.
				r = new StreamWriter(parentdirectory+"\\sort.txt");
				// Each line is one menu entry, in the order shown. Some entries carry a semicolon
				// followed by a number, and others are a bare name.
				r.WriteLine("IO;18");
				r.WriteLine("Variabili;19");
				r.WriteLine("RTOS");
				r.WriteLine("Porte Logiche");
				r.WriteLine("Flip Flop");
				r.WriteLine("Calcolo");
				r.WriteLine("Timer e Contatori");
				r.WriteLine("Operatori");
				r.WriteLine("HVAC");
				r.WriteLine("Moduli Utente;45");
				
				// Flushing inside the try means a failed write is raised here, where the empty
				// catch discards it, and not later during Close in finally.
				r.Flush();
			}
			catch {}
			finally
			{
				// r stays null if the StreamWriter constructor threw, so this guard keeps finally
				// from throwing a NullReferenceException.
				if(r != null) r.Close();
			}
		}
		/// <summary>
		/// Fills the variables folder with one-block variable and IO diagrams, writes that folder's
		/// sort.txt, then fills its "Statiche" subfolder. One StringCollection, r, collects entry
		/// names for both sort files.
		/// </summary>
		static void CreateVariablesDDCCompact(DirectoryInfo parentdirectory)
		{
			// DirectoryInfo.Create does nothing if the folder already exists, so calling this
			// again only overwrites the files inside it.
			DirectoryInfo io = new DirectoryInfo(parentdirectory.FullName+"\\Variabili e IO");
			io.Create();
            VariableBlock block;
            // A single pin list is cleared and refilled before each block is built and is passed
            // to every block constructor.
            ArrayList pins = new ArrayList();

            // sort directory
            StringCollection r = new StringCollection();

			// 000000H:0 BOOL VARIABLE
            Diagram diagram = new Diagram();
            // The display name is looked up in Pin.TypeStrings by the enum's integer value. The
            // same string becomes both the file name and the sort entry.
            string name=Pin.TypeStrings[(int)Pin.Types.Bool];
            // This type string is handed to VariableBlock. Byte and SByte below both use "VB?" and
            // differ only in the pin type.
            string vartype="Bool?";
            pins.Clear();
            // Every variable entry uses one output-style pin named "Y" with the same arguments
            // (true, 0, 999). Only the Pin.Types value changes, followed by FixAllocation = true
            // and HaveToConnect = false.
            pins.Add(new Pin("Y", Pin.Types.Bool, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 4;
            // Identifier is set after AddBlock. Among the variable blocks only Bool and Byte get
            // it, with 1000; the rest keep whatever the constructor gives them.
            block.Identifier = 1000;
            // The file is "<folder>\<name>.lib", so the menu label and the file name stay
            // identical.
            diagram.Save( io.FullName+"\\"+name+".lib");
            // Names are added in creation order. Three folder names are put in front of them
            // later, before the sort file is written.
            r.Add(name);

            // BYTE VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.Byte];
            vartype="VB?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.Byte, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 5;
            block.Identifier = 1000;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // 000000H:0 SIGNED BYTE VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.SByte];
            vartype="VB?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.SByte, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 6;
            // Unlike Bool and Byte, no Identifier is assigned here.
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // 000000H:0 WORD VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.Word];
            vartype="VW?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.Word, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 7;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // 000000H:0 UWORD VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.UWord];
            vartype="VUW?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.UWord, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 8;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // 000000H:0 LONG VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.Long];
            vartype="VL?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.Long, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype, pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 11;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // 000000H:0 ULONG VARIABLE
            diagram = new Diagram();
            name=Pin.TypeStrings[(int)Pin.Types.ULong];
            vartype="VUL?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.ULong, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new VariableBlock(vartype, pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 12;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // WORD INPUT/OUTPUT
            diagram = new Diagram();
            // The "IO " prefix keeps this file apart from the plain Word variable file saved in
            // the same folder, which would otherwise have the same name and be overwritten.
            name="IO "+Pin.TypeStrings[(int)Pin.Types.Word];
            vartype="IO?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.Word, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            // Same pin setup as the Word variable, but wrapped in an IOBlock, with the shared
            // "IO?" type string.
            block = new IOBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 7;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // UWORD INPUT/OUTPUT
            diagram = new Diagram();
            name="IO "+Pin.TypeStrings[(int)Pin.Types.UWord];
            vartype="IO?";
            pins.Clear();
            pins.Add(new Pin("Y", Pin.Types.UWord, true, 0, 999));
            ((Pin)(pins[0])).FixAllocation=true;
            ((Pin)(pins[0])).HaveToConnect= false;
            block = new IOBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 8;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // DIGITAL INPUT
            diagram = new Diagram();
            name="Ingresso Digitale";
            vartype="??";
            pins.Clear();
            // FixAllocation and HaveToConnect are not set on this pin, so it keeps the defaults
            // from the Pin constructor. Identifier 2002 is assigned after AddBlock.
            pins.Add(new Pin("Y", Pin.Types.Bool, true, 0, 999));
            block = new IOBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 22;
            block.Identifier = 2002;
            diagram.Save( io.FullName+"\\"+name+".lib");
            r.Add(name);

            // DIGITAL OUTPUT
            diagram = new Diagram();
            name="Uscita Digitale";
            vartype="??";
            pins.Clear();
            // The only pin in this method named "X" and built with false and 0, 0, instead of "Y"
            // with true, 0, 999. Identifier is 2003.
            pins.Add(new Pin("X", Pin.Types.Bool, false, 0, 0));
            block = new IOBlock(vartype,pins);
            diagram.AddBlock(block);
            diagram.ImageIndex = 34;
            block.Identifier=2003;
            diagram.Save(io.FullName+"\\"+name+".lib");
            r.Add(name);
            
            // sort directory
            StreamWriter stream=null;
            try
            {
                // Each Insert at index 0 pushes earlier entries down, so the three calls leave r
                // as Statiche, Condivise, Array, followed by the ten names added above in creation
                // order.
                r.Insert(0,"Array");
                r.Insert(0,"Condivise");
                r.Insert(0,"Statiche");
                // The folder's sort.txt gets one line per entry of r, in that order. Any exception
                // goes to the empty catch below.
                stream = new StreamWriter(io.FullName+"\\sort.txt");
                foreach ( string str in r)
                    stream.WriteLine(str);
                stream.Flush();
            }
            catch
            {}
            finally 
            { 
                if (stream!=null) 
                    stream.Close();
            }

            // sub directory
            DirectoryInfo stat = new DirectoryInfo(io.FullName+"\\Statiche");
            // Only this subfolder is created here. It holds fixed-value blocks built by
            // FixedCustomAddressBlock.CreateLibrary instead of hand-built pins.
            stat.Create();

            // 000000H:0 BOOL VALUE
            diagram = new Diagram();
            name="Bool";
            // Bool is the only call given the string with the ":0" suffix. The other seven get
            // "000000H", and all eight pass 0, 0, true.
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Bool, name, "000000H:0", 0, 0, true));
            diagram.ImageIndex = 4;
            // r is not cleared after the first sort file, so each Add here appends after the
            // thirteen entries already in it.
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // BYTE VALUE
            diagram = new Diagram();
            name="Byte";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Byte, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 5;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // 000000H SIGNED BYTE VALUE
            diagram = new Diagram();
            name="Signed Byte";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.SByte, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 6;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // 000000H WORD VALUE
            diagram = new Diagram();
            name="Short";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Word, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 7;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // 000000H UWORD VALUE
            diagram = new Diagram();
            name="Unsigned Short";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UWord, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 8;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // LONG VALUE
            diagram = new Diagram();
            name="Long";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Long, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 11;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // ULONG VALUE
            diagram = new Diagram();
            name="Unsigned Long";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.ULong, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 12;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // FLOAT VALUE
            diagram = new Diagram();
            name="Float";
            diagram.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Real, name, "000000H", 0, 0, true));
            diagram.ImageIndex = 13;
            r.Add(name);
            diagram.Save(stat.FullName+"\\"+name+".lib");

            // sort sub-directory
            try
            {
                // Because r was never emptied, this file lists the three folder names and the ten
                // variable names first, then the eight value names. That is 21 lines in all.
                stream = new StreamWriter(stat.FullName+"\\sort.txt");
                foreach ( string str in r)
                    stream.WriteLine(str);
                stream.Flush();
            }
            catch 
            {}
            finally
            {
                // stream still points at the writer closed after the first sort file if the new
                // StreamWriter fails. Calling Close again on it is harmless for StreamWriter.
                if (stream!=null)
                    stream.Close();
            }
		
		}
        /// <summary>
        /// Builds the communication folder from master and slave message blocks. Each master
        /// variant starts from ComMasterC.CreateForLibrary and then has its fields or pin types
        /// changed before it is saved. The names go to the folder's sort.txt.
        /// </summary>
        static void CreateComDDCCompact(DirectoryInfo parentdirectory)
        {
            StringCollection r = new StringCollection();
            DirectoryInfo fc = new DirectoryInfo(parentdirectory.FullName+"\\Comunicazione");
            fc.Create();
            LibBlockDiagram diagram=null;
            CodeBlock com;
            string name;

            // COMMASTER
            diagram = new LibBlockDiagram();
            name="Messaggio Seriale Master";
            // Every entry in this folder, the slave included, gets the same help resource.
            diagram.Help = ResStrings.HELP_MODBUSMASTER;
            // This first master entry keeps every default that CreateForLibrary sets.
            com = ComMasterC.CreateForLibrary();
            diagram.AddBlock(com);
            diagram.ImageIndex = 33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib HR
            diagram = new LibBlockDiagram();
            name="Leggi HR Modbus";
            diagram.Help= ResStrings.HELP_MODBUSMASTER;
            // After creation, FC is set to 0x03, the standard Modbus Read Holding Registers
            // function code, and the X pin is retyped to Word.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=0x3;
            (com as ComMasterC).GetPin("X").Type=Pin.Types.Word;
            diagram.AddBlock(com);
            diagram.ImageIndex = 33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib IR
            diagram = new LibBlockDiagram();
            name="Leggi IR Modbus";
            diagram.Help= ResStrings.HELP_MODBUSMASTER;
            // FC 0x04 is the standard Modbus Read Input Registers code. As with the
            // holding-register read, only pin X is retyped to Word.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=0x04;
            (com as ComMasterC).GetPin("X").Type=Pin.Types.Word;
            diagram.AddBlock(com);
            diagram.ImageIndex = 33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib write HR
            diagram = new LibBlockDiagram();
            name="Scrivi HR Modbus";
            diagram.Help=ResStrings.HELP_MODBUSMASTER;
            // FC 0x10 (16) is the standard Modbus Write Multiple Registers code. Here pin Y, not
            // X, is retyped, to UWord.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=0x10;
            (com as ComMasterC).GetPin("Y").Type=Pin.Types.UWord;
            diagram.AddBlock(com);
            diagram.ImageIndex =33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib read mem
            diagram = new LibBlockDiagram();
            name="Leggi Memoria";
            diagram.Help=ResStrings.HELP_MODBUSMASTER;
            // This variant and the next two set FC to a decimal value (101, 103, 105) and
            // SlaveRegister to 2058. The chained assignment gives pins X and Y the same type, Word
            // here.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=101;
            (com as ComMasterC).SlaveRegister= 2058;
            (com as ComMasterC).GetPin("X").Type= (com as ComMasterC).GetPin("Y").Type= Pin.Types.Word;
            diagram.AddBlock(com);
            diagram.ImageIndex =33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib write mem
            diagram = new LibBlockDiagram();
            name="Scrivi Memoria";
            diagram.Help=ResStrings.HELP_MODBUSMASTER;
            // Same register as the read variant, FC 103, with both pins set to UWord.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=103;
            (com as ComMasterC).SlaveRegister= 2058;
            (com as ComMasterC).GetPin("X").Type= (com as ComMasterC).GetPin("Y").Type= Pin.Types.UWord;
            diagram.AddBlock(com);
            diagram.ImageIndex =33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // lib rs bit mem
            diagram = new LibBlockDiagram();
            name="SR Bit Memoria";
            diagram.Help=ResStrings.HELP_MODBUSMASTER;
            // FC 105 also sets BitNumber to 0, and both pins become Bool.
            com = ComMasterC.CreateForLibrary();
            (com as ComMasterC).FC=105;
            (com as ComMasterC).SlaveRegister= 2058;
            (com as ComMasterC).BitNumber=0;
            (com as ComMasterC).GetPin("X").Type= (com as ComMasterC).GetPin("Y").Type= Pin.Types.Bool;
            diagram.AddBlock(com);
            diagram.ImageIndex =33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // COMSLAVE
            diagram = new LibBlockDiagram();
            name="Messaggio Seriale Slave";
            diagram.Help=ResStrings.HELP_MODBUSMASTER;
            // The slave entry comes from ComSlaveC and is saved with no changes after creation.
            com = ComSlaveC.CreateForLibrary();
            diagram.AddBlock(com);
            diagram.ImageIndex = 33;
            diagram.Save(fc.FullName+"\\"+name+".lib");
            r.Add(name);

            // sort directory
            StreamWriter strm = null;
            try
            {
                // Writes the eight entry names in creation order, one per line, replacing any
                // existing sort.txt.
                strm = new StreamWriter(fc.FullName+"\\sort.txt");
                foreach ( string st in r)
                    strm.WriteLine(st);
                strm.Flush();
            }
            catch 
            {}
            finally
            {
                // strm is null only when the constructor failed, so the guard keeps finally from
                // throwing.
                if (strm != null) 
                    strm.Close();
            }
        }
        /// <summary>
        /// Saves seven HVAC block entries into the "HVAC" folder, each in a new LibBlockDiagram
        /// with its own help text and image index. No names are collected here and no sort.txt is
        /// written for this folder.
        /// </summary>
        static void CreateHVACCompact(DirectoryInfo parentdirectory)
        {
            DirectoryInfo dc = new DirectoryInfo(parentdirectory.FullName+"\\HVAC");
            dc.Create();

            // lib PIDBlock
            LibBlockDiagram diagram = new LibBlockDiagram();
            CodeBlock block;
            // The file name is this string plus ".lib". Each entry below reassigns name, diagram
            // and block before it is saved.
            string name = "Regolatore PI";
            diagram.Help=ResStrings.HELP_PID;
            // The block comes from the class's CreateForLibrary factory and is added unchanged.
            block = PIDBlockC.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 32;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib ROnOff
            diagram = new LibBlockDiagram();
            name="Regolatore On Off";
            diagram.Help=ResStrings.HELP_REGONOFF;
            block = ROnOffBlockC.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 32;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib Compensator
            diagram = new LibBlockDiagram();
            name="Compensatore";
            diagram.Help=ResStrings.HELP_COMPENSATOR;
            block = CompensatorBlockC.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 37;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib Insert1
            diagram = new LibBlockDiagram();
            name="Inseritore con Termico";
            diagram.Help=ResStrings.HELP_INSERTERT;
            block = Inserter1Blockc.CreateForLibrary();
            diagram.AddBlock(block);
            // The two inserter entries and the two pump entries share image index 38. They differ
            // in block class and help resource.
            diagram.ImageIndex = 38;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib Insert2
            diagram = new LibBlockDiagram();
            name="Inseritore con Consensi";
            diagram.Help=ResStrings.HELP_INSERTERFC;
            block = Inserter2Blockc.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 38;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib Pumps1
            diagram = new LibBlockDiagram();
            name="Scambio Pompe Termico";
            diagram.Help=ResStrings.HELP_PUMPST;
            block = Pumps1Blockc.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 38;
            diagram.Save(dc.FullName+"\\"+name+".lib");

            // lib Pumps2
            diagram = new LibBlockDiagram();
            name="Scambio Pompe Consensi";
            diagram.Help=ResStrings.HELP_PUMPSFC;
            block = Pumps2Blockc.CreateForLibrary();
            diagram.AddBlock(block);
            diagram.ImageIndex = 38;
            diagram.Save(dc.FullName+"\\"+name+".lib");

        }
		/// <summary>
		/// Builds the calculation tree: a root "Calcolo" folder holding "Confronto", a nested
		/// "Calcolo" and "Bit a Bit" subfolders. Each entry is a factory-made block in a new
		/// LibBlockDiagram. No sort files are written here.
		/// </summary>
		static void CreateMathematicsCompact(DirectoryInfo parentdirectory)
		{
            LibBlockDiagram diagram;
            CodeBlock block;
            string name;
			DirectoryInfo confronto,calcolo,bit_a_bit;

			// root directory
			calcolo = new DirectoryInfo(parentdirectory.FullName+"\\Calcolo");
			// This is the root folder. The same variable is later reused for the nested folder of
			// the same name.
			calcolo.Create();
            			
			// sub directory
			confronto = new DirectoryInfo(calcolo.FullName+"\\Confronto");
			// The comparison subfolder holds the comparator and min/max entries.
			confronto.Create();

			// Comparer
			diagram = new LibBlockDiagram();
			name="Comparatore";
			diagram.Help=ResStrings.HELP_COMPARATOR;
			block = ComparerBlockc.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 2;
			diagram.Save(confronto.FullName+"\\"+name+ ".lib");

			// MinMax
			diagram = new LibBlockDiagram();
			name="Minimo Massimo";
            diagram.Help = ResStrings.HELP_MINMAX;
			block = MinMaxBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 2;
			diagram.Save(confronto.FullName+"\\"+name+ ".lib");

			// sub directory
			calcolo = new DirectoryInfo(calcolo.FullName+"\\Calcolo");
			// From here on, calcolo points at "<parent>\Calcolo\Calcolo", and the arithmetic
			// entries below are saved there.
			calcolo.Create();

			// Add
			diagram = new LibBlockDiagram();
			name="Sommatore";
			diagram.Help = ResStrings.HELP_ADD;
			block = AddBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 23;
			diagram.Save(calcolo.FullName+"\\"+name+ ".lib");

			// Sub
			Diagram c = new LibBlockDiagram();
			name="Sottrattore";
			// This entry is held in its own Diagram-typed variable and no Help is assigned to it,
			// unlike the other arithmetic entries.
			block = SubBlockC.CreateForLibrary();
			c.AddBlock(block);
			c.ImageIndex = 24;
			// Saved into the nested folder like the other arithmetic entries.
			c.Save(calcolo.FullName+"\\"+name+ ".lib");

			// Multiplicator
			diagram = new LibBlockDiagram();
			name="Moltiplicatore";
			diagram.Help = ResStrings.HELP_MUL;
			block = MulBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 25;
			diagram.Save(calcolo.FullName+"\\"+name + ".lib");

			// Divider
			diagram = new LibBlockDiagram();
			name="Divisore";
			diagram.Help = ResStrings.HELP_DIV;
			block = DivBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 26;
			diagram.Save(calcolo.FullName+"\\"+name + ".lib");

           // AverageCalculator
			diagram = new LibBlockDiagram();
			name="Mediatore";
			diagram.Help = ResStrings.HELP_AVG;
			block = AVGBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 30;
			diagram.Save(calcolo.FullName+"\\"+name + ".lib");

			// ChangeSigner
			diagram = new LibBlockDiagram();
			name="Cambia Segno";
			diagram.Help = ResStrings.HELP_CHANGESIGN;
			block = ChangeBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 31;
			diagram.Save(calcolo.FullName+"\\"+name + ".lib");

			// Abs
			diagram = new LibBlockDiagram();
			name="Valore Assoluto";
			diagram.Help = ResStrings.HELP_ABS;
			block = ABSBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 35;
			diagram.Save(calcolo.FullName+"\\"+name + ".lib");
			
			// sub directory
			bit_a_bit = new DirectoryInfo(calcolo.Parent.FullName+"\\Bit a Bit");
			// calcolo now points at the nested folder, so Parent walks back up one level. With
			// parent C:\L the path is C:\L\Calcolo\Calcolo, its Parent is C:\L\Calcolo, and the
			// result is C:\L\Calcolo\Bit a Bit.
			bit_a_bit.Create();

			// LogicBit
			diagram = new LibBlockDiagram();
			name="Operatore Logico";
			diagram.Help = ResStrings.HELP_LOGICBIT;
			block = OPLBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 1;
			// Both bitwise entries share image index 1 and are saved into the "Bit a Bit" folder.
			diagram.Save(bit_a_bit.FullName+"\\"+name+ ".lib");

			// NotBit
			diagram = new LibBlockDiagram();
			name="Complemento";
			diagram.Help = ResStrings.HELP_NOTBIT;
			block = InvertBlockC.CreateForLibrary();
			diagram.AddBlock(block);
			diagram.ImageIndex = 1;
			diagram.Save(bit_a_bit.FullName+"\\"+name+ ".lib");
		}
	}
}
