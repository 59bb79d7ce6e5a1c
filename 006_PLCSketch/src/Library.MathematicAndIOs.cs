/*
 * Builds the on-disk block library: each private static method takes a parent directory, creates a
 * named subfolder under it, and writes one .lib file per block. For each block it creates a
 * diagram, adds a single block, sets an image index and saves it as the block name plus .lib.
 * Calculation and board blocks come ready-made from each block type's CreateForLibrary. IO and
 * variable blocks are assembled here from a one-pin list that is cleared and refilled for each
 * block. The IO and variable methods also record each saved name in order and write the names, one
 * per line, to a sort.txt in the same folder. The methods touch only local state, so they can be
 * called independently, but each needs a parent directory in which folders can be created.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Specialized;
using System.IO;

using RalroVio.Controls;

using PLCSketch.Resources;

namespace PLCSketch
{
	public partial class Library
	{
		#region [private] Calcolo
		//*************************************************************************
		// Crea i file Lib per il Calcolo
		//*************************************************************************	
		private static void CreateMathematic(DirectoryInfo parentdirectory)
		{
			// Nuova directory di libreria
			DirectoryInfo lib = new DirectoryInfo(parentdirectory.FullName + "\\Calcolo");
			// DirectoryInfo.Create does nothing when the folder already exists, so running this
			// again over an existing library does not fail at this step.
			lib.Create();

			// Comparison blocks go in their own Confronto subfolder. Later dir is reassigned for
			// the arithmetic and bitwise groups, so each block lands in whichever group folder dir
			// holds when its Save runs.
			DirectoryInfo dir = new DirectoryInfo(lib.FullName + "\\Confronto");
			dir.Create();

			// **** Comparatore
			LibBlockDiagram d1 = new LibBlockDiagram();
			// nomeblocco doubles as the file name: the saved path is dir, a backslash, the name
			// and .lib, so this block becomes Confronto\Comparatore.lib under the Calcolo folder.
			string nomeblocco = "Comparatore";

			// Help text is taken from the ResStrings resources, with one resource entry per
			// library block.
			d1.Help = ResStrings.HELP_COMPARATOR;

			// Unlike the IO and variable blocks further down, this block arrives fully built from
			// CreateForLibrary. The method only wraps it in a diagram with help text and an image
			// index.
			CodeBlock cb = ComparerBlock.CreateForLibrary();

			d1.AddBlock(cb);
            // Both comparison entries use image index 2, while each arithmetic block below gets
            // its own index.
            d1.ImageIndex = 2;
			d1.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** Minimo e Massimo
			LibBlockDiagram d2 = new LibBlockDiagram();
			nomeblocco = "Minimo Massimo";

			d2.Help = ResStrings.HELP_MINMAX;

			// cb is a single variable rebound for each block. d1 already holds the previous block
			// object, so reassigning cb does not change what d1 contains.
			cb = MinMaxBlock.CreateForLibrary();

			d2.AddBlock(cb);
			d2.ImageIndex = 2;
			d2.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** SOMMATORE
			dir = new DirectoryInfo(lib.FullName + "\\Calcolo");
			// The arithmetic subfolder has the same name as its parent, so these files end up
			// under Calcolo\Calcolo. The adder through the absolute-value block all save here
			// until dir changes again.
			dir.Create();

			LibBlockDiagram d7 = new LibBlockDiagram();
			nomeblocco = "Sommatore";

			d7.Help = ResStrings.HELP_ADD;
			 
			// The arithmetic blocks follow the same four steps each time: help text, a prebuilt
			// block from CreateForLibrary, an image index, then Save into the current dir.
			cb = AddBlock.CreateForLibrary();
 
			d7.AddBlock(cb);
			d7.ImageIndex = 23;
			d7.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** SOTTRATTORE
			LibBlockDiagram d8 = new LibBlockDiagram();
			nomeblocco = "Sottrattore";

			d8.Help = ResStrings.HELP_SUB;

			cb = SubBlock.CreateForLibrary();

			d8.AddBlock(cb);
			d8.ImageIndex = 24;
			d8.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			
			// **** MOLTIPLICATORE
			LibBlockDiagram d9 = new LibBlockDiagram();
			nomeblocco = "Moltiplicatore";

			d9.Help = ResStrings.HELP_MUL;

			cb = MulBlock.CreateForLibrary();

			d9.AddBlock(cb);
			d9.ImageIndex = 25;
			d9.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			
			// **** DIVISORE
			LibBlockDiagram d10 = new LibBlockDiagram();
			nomeblocco = "Divisore";

			d10.Help = ResStrings.HELP_DIV;

			cb = DivBlock.CreateForLibrary();

			d10.AddBlock(cb);
			d10.ImageIndex = 26;
			d10.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** MEDIATORE
			LibBlockDiagram d12 = new LibBlockDiagram();
			nomeblocco = "Mediatore";

			d12.Help = ResStrings.HELP_AVG;
			
			cb = AVGBlock.CreateForLibrary();

			d12.AddBlock(cb);
			d12.ImageIndex = 30;
			d12.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** Cambiasegno
			LibBlockDiagram d13 = new LibBlockDiagram();
			nomeblocco = "Cambia Segno";

			d13.Help = ResStrings.HELP_CHANGESIGN;

			cb = ChangeBlock.CreateForLibrary();

			d13.AddBlock(cb);
            d13.ImageIndex = 31;
			d13.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** Valore Assoluto
			LibBlockDiagram d16 = new LibBlockDiagram();
			nomeblocco = "Valore Assoluto";

			d16.Help = ResStrings.HELP_ABS;

			cb = ABSBlock.CreateForLibrary();

			d16.AddBlock(cb);
			d16.ImageIndex = 35;
			d16.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** Aritmetico Bit
			dir = new DirectoryInfo(lib.FullName + "\\Bit a Bit");
			// Bitwise operator and complement blocks are saved into the Bit a Bit subfolder, and
			// both use image index 1.
			dir.Create();

			LibBlockDiagram d3 = new LibBlockDiagram();
			nomeblocco = "Operatore Logico";

			d3.Help = ResStrings.HELP_LOGICBIT;

			cb = OPLBlock.CreateForLibrary();

			d3.AddBlock(cb);
      d3.ImageIndex = 1;
			d3.Save(dir.FullName + "\\" + nomeblocco + ".lib");

			// **** Complemento Bit
			LibBlockDiagram d4 = new LibBlockDiagram();
			nomeblocco = "Complemento";

			d4.Help = ResStrings.HELP_NOTBIT;

			cb = InvertBlock.CreateForLibrary();

			d4.AddBlock(cb);
      d4.ImageIndex = 1;
			d4.Save(dir.FullName + "\\" + nomeblocco + ".lib");
		}
		#endregion
		
		#region [private] IO
		//*************************************************************************
		// Crea i file Lib per gli IO
		//*************************************************************************	
		private static void CreateIOs(DirectoryInfo parentdirectory)
		{
			// Nuova directory di libreria
			DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\IO");
			// IO blocks are built here from explicit pins, not from a CreateForLibrary factory.
			// Each one is saved into the IO subfolder and listed in sort.txt.
			dir.Create();

			ArrayList l=new ArrayList();            //Array di pins
			StringCollection files=new StringCollection();      //Array di tutti i files diagrammi
			
			// cb is declared once and rebound to a new IOBlock for each of the four entries.
			IOBlock cb;
			
			// **** Ingresso Analogico
			Diagram d1 = new Diagram(); 
			string nomeblocco = "Ingresso analogico";
			string text="??";
						
			// l is cleared before each block, so the list handed to the IOBlock constructor holds
			// only the one pin added just below it.
			l.Clear();
			// The input entries carry a pin named Y built with true, 0 and 999. The output entries
			// carry a pin named X built with false, 0 and 0. The analog input pin is Word, while
			// the analog output pin is UWord.
			l.Add(new Pin("Y",Pin.Types.Word,true,0,999,Pin.PinType.Normal));
			cb=new IOBlock(text,l);

			d1.AddBlock(cb);
			d1.ImageIndex=20;
			// Identifiers run from 2000 to 2003 across the four IO blocks, in save order. Each one
			// is assigned before that diagram's Save is called.
			cb.Identifier=2000;
			
			d1.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			// files stores the bare block name, without folder or extension, in the order the
			// diagrams are saved.
			files.Add(nomeblocco);
			
			//**** Uscita Analogica
			Diagram d2 = new Diagram();
			nomeblocco = "Uscita analogica";
			text="??";

			l.Clear();
			l.Add(new Pin("X",Pin.Types.UWord,false,0,0,Pin.PinType.Normal));
			cb=new IOBlock(text,l);
			
			d2.AddBlock(cb);
			d2.ImageIndex=21;
			cb.Identifier=2001;
			d2.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** Ingresso Digitale
			Diagram d3 = new Diagram();
			nomeblocco = "Ingresso Digitale";
			text="??";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Bool,true,0,999,Pin.PinType.Normal));
			cb=new IOBlock(text,l);

			d3.AddBlock(cb);
			d3.ImageIndex=22;
			cb.Identifier=2002;
			
			d3.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			//**** Uscita Digitale
			Diagram d4 = new Diagram();
			nomeblocco = "Uscita Digitale";
			text="??";

			l.Clear();
			l.Add(new Pin("X",Pin.Types.Bool,false,0,0,Pin.PinType.Normal));
			cb=new IOBlock(text,l);
			
			d4.AddBlock(cb);
			d4.ImageIndex=34;
			cb.Identifier=2003;
			
			d4.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// Salvo il file che mantiene l'ordinamento negli AddIn
			StreamWriter fw=null;
			// sort.txt receives one name per line in save order: Ingresso analogico, Uscita
			// analogica, Ingresso Digitale, Uscita Digitale. Any exception while opening or
			// writing is caught and dropped, so the method still returns normally. The finally
			// block closes the writer only when it was actually created.
			try
			{
				fw=new StreamWriter(dir.FullName+"\\sort.txt");
				foreach(string file in files)
				{
					fw.WriteLine(file);
				}
				fw.Flush();
			}
			catch{}
			finally
			{
                if (fw != null)
				    fw.Close();
			}
            
			files.Clear();
		}
		#endregion

		#region [private] Schede Aggiuntive
		//*************************************************************************
		// Crea i file Lib per le schede
		//*************************************************************************	
		private static void CreateBoards(DirectoryInfo parentdirectory)
		{
			// Nuova directory di libreria
			DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\Schede Espansione");
			// Expansion-board blocks are saved into the Schede Espansione subfolder. Like the
			// calculation blocks, they come prebuilt from CreateForLibrary.
			dir.Create();

			StringCollection files=new StringCollection();      //Array di tutti i files diagrammi
						
			// **** Messaggio
			Diagram d1 = new Diagram(); 			
			string nomeblocco = "Messaggio Seriale";
			
			MessageBlock mb = MessageBlock.CreateForLibrary();

			d1.AddBlock(mb);
			d1.ImageIndex=44;
			
			d1.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			
			//**** Scheda Remota
			Diagram d2 = new Diagram();
            nomeblocco = "Scheda Remota";

			// The remote-board block is wrapped and saved exactly like the serial message block,
			// with image index 47 instead of 44.
			MessageRemoteBoardBlock mrb = MessageRemoteBoardBlock.CreateForLibrary();

            d2.AddBlock(mrb);
			d2.ImageIndex=47;
			
			d2.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			
			// Salvo il file che mantiene l'ordinamento negli AddIn
			StreamWriter fw=null;
			try
			{
				// The writer is opened, flushed and closed with the same catch-and-finally pattern
				// used in the IO method.
				fw=new StreamWriter(dir.FullName+"\\sort.txt");
				foreach(string file in files)
				{
					fw.WriteLine(file);
				}
				fw.Flush();
			}
			catch{}
			finally
			{
                if (fw != null)
				    fw.Close();
			}
            
			files.Clear();
		}
		#endregion

		#region [private] IO isolato
		//*************************************************************************
		// Crea i file Lib per gli IO
		//*************************************************************************	
		private static void CreateStandAloneIOs(DirectoryInfo parentdirectory)
		{
			// Nuova directory di libreria
			DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\IO");
			// Produces the same four IO diagrams, pins, image indexes, identifiers 2000 to 2003
			// and sort.txt as CreateIOs. The output goes to an IO folder under whatever parent
			// directory this call receives.
			dir.Create();

			ArrayList l=new ArrayList();            //Array di pins
			StringCollection files=new StringCollection();      //Array di tutti i files diagrammi
			
			IOBlock cb;
			
			// **** Ingresso Analogico
			Diagram d1 = new Diagram(); 
			string nomeblocco = "Ingresso analogico";
			string text="??";
						
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Word,true,0,999,Pin.PinType.Normal));
			cb=new IOBlock(text,l);

			d1.AddBlock(cb);
			d1.ImageIndex=20;
			cb.Identifier=2000;
			
			d1.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			//**** Uscita Analogica
			Diagram d2 = new Diagram();
			nomeblocco = "Uscita analogica";
			text="??";

			l.Clear();
			l.Add(new Pin("X",Pin.Types.UWord,false,0,0,Pin.PinType.Normal));
			cb=new IOBlock(text,l);
			
			d2.AddBlock(cb);
			d2.ImageIndex=21;
			cb.Identifier=2001;
			d2.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** Ingresso Digitale
			Diagram d3 = new Diagram();
			nomeblocco = "Ingresso Digitale";
			text="??";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Bool,true,0,999,Pin.PinType.Normal));
			cb=new IOBlock(text,l);

			d3.AddBlock(cb);
			d3.ImageIndex=22;
			cb.Identifier=2002;
			
			d3.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			//**** Uscita Digitale
			Diagram d4 = new Diagram();
			nomeblocco = "Uscita Digitale";
			text="??";

			l.Clear();
			l.Add(new Pin("X",Pin.Types.Bool,false,0,0,Pin.PinType.Normal));
			cb=new IOBlock(text,l);
			
			d4.AddBlock(cb);
			d4.ImageIndex=34;
			cb.Identifier=2003;
			
			d4.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// Salvo il file che mantiene l'ordinamento negli AddIn
			StreamWriter fw=null;
			try
			{
				fw=new StreamWriter(dir.FullName+"\\sort.txt");
				foreach(string file in files)
				{
					fw.WriteLine(file);
				}
				fw.Flush();
			}
			catch{}
			finally
			{
                if (fw != null)
				    fw.Close();
			}
            
			files.Clear();
		}
		#endregion

		#region [private] Variabili isolate
		//*************************************************************************
		// Crea i file Lib per le variabili
		//*************************************************************************	
		private static void CreateStandAloneVariables(DirectoryInfo parentdirectory)
		{
			// Nuova directory di libreria
			DirectoryInfo dir = new DirectoryInfo(parentdirectory.FullName + "\\Variabili");
			// Variable blocks are saved into a Variabili subfolder, one file per scalar type.
			// Array types go into a nested Array folder further down.
			dir.Create();

			ArrayList l=new ArrayList();            //Array di pins
			StringCollection files=new StringCollection();      //Array di tutti i files diagrammi
			
			VariableBlock cb;
			
			// **** BOOL
			Diagram d1 = new Diagram(); 
			// Scalar file names come from Pin.TypeStrings indexed by the Pin.Types value cast to
			// int. Each file is therefore named after its type's text, which relies on that array
			// lining up with the enum order.
			string nomeblocco = Pin.TypeStrings[(int)Pin.Types.Bool] ;
			string text="Bool?";
						
			l.Clear();
			// Each variable block gets a single pin Y of its own type. FixAllocation is set to
			// true and HaveToConnect to false on that pin in l before the VariableBlock is
			// constructed from the list.
			l.Add(new Pin("Y",Pin.Types.Bool,true,0,999,Pin.PinType.Normal));
			
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			// The block is built only after the pin flags are set, so the list it receives already
			// carries them.
			cb=new VariableBlock(text,l);

			d1.AddBlock(cb);
			d1.ImageIndex=4;
            cb.Identifier=1000;
				
			d1.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE BIT
			Diagram d2 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.Bit];
			text="VB?";
						
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Bit,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);

			d2.AddBlock(cb);
			d2.ImageIndex=5;
            cb.Identifier=1000;
			
			d2.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE BYTE
			Diagram d3 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.Byte];
			text="VB?";
						
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Byte,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);
			
			d3.AddBlock(cb);
			d3.ImageIndex=6;
			d3.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE WORD
			Diagram d4 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.Word];
			text="VW?";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Word,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);
			d4.AddBlock(cb);
			d4.ImageIndex=7;
			
			d4.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE USIGNED WORD
			Diagram d5 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.UWord];
			text="VUW?";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.UWord,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);
			d5.AddBlock(cb);
			d5.ImageIndex=8;
			
			d5.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE INT
			Diagram d6 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.Int];
			text="VI?";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.Int,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);
			d6.AddBlock(cb);
			d6.ImageIndex=9;
			
			d6.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);
			
			// **** VARIABILE UINT
			Diagram d7 = new Diagram();
			nomeblocco = Pin.TypeStrings[(int)Pin.Types.UInt];
			text="VUI?";
			
			l.Clear();
			l.Add(new Pin("Y",Pin.Types.UInt,true,0,999,Pin.PinType.Normal));
			((Pin)l[0]).FixAllocation=true;
			((Pin)l[0]).HaveToConnect=false;
			
			cb=new VariableBlock(text,l);
			d7.AddBlock(cb);
			d7.ImageIndex=10;
			
			d7.Save(dir.FullName + "\\" + nomeblocco + ".lib");
			files.Add(nomeblocco);

			// Salvo il file che mantiene l'ordinamento negli AddIn
			StreamWriter fw=null;
			try
			{
				// This sort.txt lists the seven scalar types, Bool through UInt, in save order. It
				// is written and files is cleared before any array entry is created, so array
				// names never appear in it.
				fw=new StreamWriter(dir.FullName+"\\sort.txt");
				foreach(string file in files)
				{
					fw.WriteLine(file);
				}
				fw.Flush();
			}
			catch{}
			finally
			{
                if (fw != null)
				    fw.Close();
			}
            
			files.Clear();

            // **** ARRAY

            DirectoryInfo dir2 = new DirectoryInfo(dir.FullName + "\\Array");
            // Array variables go in an Array subfolder nested inside Variabili. It is created only
            // after the scalar sort.txt has been written.
            dir2.Create();

            // **** VARIABILE ARRAY BYTE
            Diagram d11 = new Diagram();
            // Array file names come from Pin.GetTextType rather than from the TypeStrings table
            // used for the scalar types.
            nomeblocco = Pin.GetTextType( Pin.Types.ArrayByte );
            text = "Array?";

            l.Clear();
            l.Add(new Pin("Y", Pin.Types.ArrayByte, true, 0, 999, Pin.PinType.Normal));
            ((Pin)l[0]).FixAllocation = true;
            ((Pin)l[0]).HaveToConnect = false;

            // The array pin gets the same FixAllocation and HaveToConnect settings as the scalar
            // pins before this block is built.
            cb = new VariableBlock(text, l);

            d11.AddBlock(cb);
            d11.ImageIndex = 5;
            cb.Identifier = 1000;

            d11.Save(dir2.FullName + "\\" + nomeblocco + ".lib");
            files.Add(nomeblocco);

            // The diagram d11 is saved a second time under the ArrayBit name. Before that save,
            // its image index changes from 5 to 6 and the pin object in l is retyped to ArrayBit,
            // so one diagram object produces two files.
            nomeblocco = Pin.GetTextType(Pin.Types.ArrayBit);
            d11.ImageIndex = 6;
            ((Pin)l[0]).Type = Pin.Types.ArrayBit;
            d11.Save(dir2.FullName + "\\" + nomeblocco + ".lib");
            files.Add(nomeblocco);

            // **** VARIABILE ARRAY INT
            Diagram d12 = new Diagram();
            // The integer arrays repeat the same pattern as the byte arrays, with a fresh diagram
            // d12 and a new one-pin list.
            nomeblocco = Pin.GetTextType(Pin.Types.ArrayInt);
            text = "Array?";

            l.Clear();
            l.Add(new Pin("Y", Pin.Types.ArrayInt, true, 0, 999, Pin.PinType.Normal));
            ((Pin)l[0]).FixAllocation = true;
            ((Pin)l[0]).HaveToConnect = false;

            cb = new VariableBlock(text, l);

            d12.AddBlock(cb);
            d12.ImageIndex = 7;
            cb.Identifier = 1000;

            d12.Save(dir2.FullName + "\\" + nomeblocco + ".lib");
            files.Add(nomeblocco);

            // As with d11, d12 is saved again under the ArrayUInt name. Its image index moves from
            // 7 to 8 and the pin in l is retyped to ArrayUInt before this second Save.
            nomeblocco = Pin.GetTextType(Pin.Types.ArrayUInt);
            d12.ImageIndex = 8;
            ((Pin)l[0]).Type = Pin.Types.ArrayUInt;
            d12.Save(dir2.FullName + "\\" + nomeblocco + ".lib");
            files.Add(nomeblocco);

		}
		#endregion
	}
}
