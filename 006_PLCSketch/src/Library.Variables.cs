/*
 * Builds a "Variabili" folder under the given parent and fills it with library files, one per
 * variable type. Each file is a Diagram holding a single block with one pin named "Y", saved as
 * "<name>.lib". Plain local variables go in the folder itself; array, shared ("Condivise") and
 * fixed-address ("Statiche") variants go in three subfolders. Every folder gets a sort.txt that
 * lists its entries in the order they were created, and the top-level list starts with the three
 * subfolder names. One pin list and one name collection are reused throughout, so each section
 * must clear them before it adds anything.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class Library
	{
		/// <summary>
		/// Create an directory where putting all local variable library
		/// </summary>
		/// <param name="parentdirectory">Folder where the variables folder is created</param>
		private static void CreateVariables(System.IO.DirectoryInfo parentdirectory)
		{
			// Create Variables folder
			System.IO.DirectoryInfo varfolder=new System.IO.DirectoryInfo(parentdirectory.FullName+"\\"+"Variabili");
			// DirectoryInfo.Create does nothing if the folder already exists, so existing files in
			// it are overwritten rather than causing an error. Paths are joined with a literal
			// backslash throughout, so they follow the Windows separator. Folder creation is not
			// inside a try block, so a failure here propagates to the caller before any file is
			// written.
			varfolder.Create();

			// block, d and name are reassigned for every entry. Each section starts from a new
			// Diagram, except the array constant entries, which reuse the previous one.
			VariableBlock block;
			// A single pin list is shared by every VariableBlock and SharedVariableBlock built
			// below. Each section clears it before adding its one pin, so pinlist[0] is always the
			// pin that section just created.
			ArrayList pinlist=new ArrayList();
			// Collects the entry names of the folder being filled, in creation order, so that
			// folder's sort.txt can be written. It is cleared before each new folder starts.
			StringCollection initialize=new StringCollection();
			Diagram d;
			string name;

			// Create bool variables
			d=new Diagram();
			// The display name, the file name and the sort.txt entry all come from
			// Pin.TypeStrings, indexed by the enum value. Each Pin.Types value used this way must
			// therefore fall within that array.
			name=Pin.TypeStrings[(int)Pin.Types.Bool];
			string help="Bool?";
			pinlist.Clear();
			// Every single-pin entry in this method builds its pin with the same arguments apart
			// from the type. The pin is then marked with a fixed allocation and, for local
			// variables, as not needing a connection.
			pinlist.Add(new Pin("Y",Pin.Types.Bool,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			// The first argument is the block's text, and the pin list supplies its only pin.
			block=new VariableBlock(help,pinlist);
			d.AddBlock(block);
			// Image indexes are chosen per type, and the same index is reused for the matching
			// type in the shared and fixed folders; for example, 4 is used for Bool in all three.
			d.ImageIndex=4;
			// Identifier is set after AddBlock but before Save, so the value is in place when the
			// diagram is written.
			block.Identifier=1000;
			// The file lands at Variabili\<type string>.lib, so two types with the same
			// TypeStrings text would overwrite each other's file.
			d.Save(varfolder.FullName+"\\"+name+".lib");
			// The entry is recorded only after Save returns, so the list follows creation order.
			initialize.Add(name);

			// Create constant bool variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.BoolConst];
			string help1="VB?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.BoolConst,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			// Same pattern as the Bool entry, with the constant type and its own image index.
			block=new VariableBlock(help1,pinlist);
			d.AddBlock(block);
			d.ImageIndex=5;
			block.Identifier=1000;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create parameter bool variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.BoolParam];
			string help2="VB?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.BoolParam,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			// This entry and the other single-value local types below follow the Bool pattern, but
			// they do not assign block.Identifier before saving.
			block=new VariableBlock(help2,pinlist);
			d.AddBlock(block);
			d.ImageIndex=6;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create word variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Word];
			string help3="VW?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Word,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help3,pinlist);
			d.AddBlock(block);
			d.ImageIndex=7;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned word variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.UWord];
			string help4="VUW?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.UWord,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help4,pinlist);
			d.AddBlock(block);
			d.ImageIndex=8;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create int variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Int];
			string help5="VI?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Int,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help5,pinlist);
			d.AddBlock(block);
			d.ImageIndex=9;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned int variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.UInt];
			string help6="VUI?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.UInt,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help6,pinlist);
			d.AddBlock(block);
			d.ImageIndex=10;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create long variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Long];
			string help7="VL?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Long,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			// Word, unsigned word, int, unsigned int, long, unsigned long and float each follow
			// the same steps with consecutive image indexes 7 to 13.
			block=new VariableBlock(help7,pinlist);
			d.AddBlock(block);
			d.ImageIndex=11;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned long variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.ULong];
			string help8="VUL?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.ULong,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help8,pinlist);
			d.AddBlock(block);
			d.ImageIndex=12;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create real variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Float];
			string help9="VF?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Float,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(help9,pinlist);
			d.AddBlock(block);
			d.ImageIndex=13;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

#region Eventuali variabili di tipo tempo
			// Create time variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Time];
			string helpT="P?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Time,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			// The time entries use image indexes 39 to 41 and are recorded in the same top-level
			// list as the other types.
			block=new VariableBlock(helpT,pinlist);
			d.AddBlock(block);
			d.ImageIndex=39;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create time constant variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.TimeConst];
			string helpTC="BP?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.TimeConst,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(helpTC,pinlist);
			d.AddBlock(block);
			d.ImageIndex=40;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create time parameter variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.TimeParam];
			string helpTP="Struct?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.TimeParam,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(helpTP,pinlist);
			d.AddBlock(block);
			d.ImageIndex=41;
			d.Save(varfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);
#endregion

			// Write sort.txt
			StreamWriter sw=null;
			// The listing is written inside try/catch/finally so that an I/O error does not stop
			// the method. Creation of the array, shared and fixed folders continues either way.
			try
			{
				// Aggiungo le tre directory
				initialize.Insert(0,"Array");
				initialize.Insert(0,"Condivise");
				initialize.Insert(0,"Statiche");

				// StreamWriter with a path replaces any existing sort.txt, and each name becomes
				// one line.
				sw=new StreamWriter(varfolder.FullName+"\\"+"sort.txt");
				foreach (string s in initialize) sw.WriteLine(s);
				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				// The writer is closed only if its constructor succeeded. A failure while opening
				// leaves sw null, and this check keeps Close from being called on null.
				if (sw!=null) sw.Close();
			}

			// Create arrays variables
			initialize.Clear();
			// The folder name matches the "Array" entry just written into the parent's sort.txt.
			System.IO.DirectoryInfo arrayfolder=new System.IO.DirectoryInfo(varfolder.FullName+"\\"+"Array");
			arrayfolder.Create();

			// Create array bool variables
			d=new Diagram();
			// Array entries take their names from Pin.GetTextType rather than from the TypeStrings
			// table used for single values.
			name=Pin.GetTextType(Pin.Types.BoolArray);
			string hello="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.BoolArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(hello,pinlist);
			d.AddBlock(block);
			d.ImageIndex=5;
			// Every array base entry sets Identifier to 1000 before its first save.
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array constant bool variables
			name=Pin.GetTextType(Pin.Types.BoolArrayConst);
			// No new Diagram, block or pin is made here. The diagram just saved is given a new
			// image index, and the pin held in pinlist[0] is switched to the constant type before
			// the same diagram is saved again under the constant's name. This works only because
			// the base entry was saved first.
			d.ImageIndex=6;
			((Pin) pinlist[0]).Type=Pin.Types.BoolArrayConst;
			// Because d is reused, the block's Identifier of 1000 and the pin's flags carry over
			// from the previous save.
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array byte variables
			d=new Diagram();
			name=Pin.GetTextType(Pin.Types.ByteArray);
			string hellob="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.ByteArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(hellob,pinlist);
			d.AddBlock(block);
			d.ImageIndex=7;
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array byte constant variables
			name=Pin.GetTextType(Pin.Types.ByteArrayConst);
			// Same reuse as the bool pair: the byte array diagram is saved a second time with
			// image 8 and the constant type.
			d.ImageIndex=8;
			((Pin) pinlist[0]).Type=Pin.Types.ByteArrayConst;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array uint variables
			d=new Diagram();
			name=Pin.GetTextType(Pin.Types.UIntArray);
			string helloui="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.UIntArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(helloui,pinlist);
			d.AddBlock(block);
			d.ImageIndex=9;
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array uint constant variables
			name=Pin.GetTextType(Pin.Types.UIntArrayConst);
			// The unsigned int array constant reuses the diagram just saved, this time with image
			// 10.
			d.ImageIndex=10;
			((Pin) pinlist[0]).Type=Pin.Types.UIntArrayConst;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array word variables
			d=new Diagram();
			name=Pin.GetTextType(Pin.Types.WordArray);
			string hellow="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.WordArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(hellow,pinlist);
			d.AddBlock(block);
			d.ImageIndex=11;
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array word constant variables
			name=Pin.GetTextType(Pin.Types.WordArrayConst);
			// The word array constant reuses its diagram with image 12. The int array that follows
			// has no constant partner.
			d.ImageIndex=12;
			((Pin) pinlist[0]).Type=Pin.Types.WordArrayConst;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create array int variables
			d=new Diagram();
			name=Pin.GetTextType(Pin.Types.IntArray);
			string helloi="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.IntArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(helloi,pinlist);
			d.AddBlock(block);
			d.ImageIndex=13;
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

#region Eventuali variabili di tipo tempo
			// Create array time variables
			d=new Diagram();
			name=Pin.GetTextType(Pin.Types.TimeArray);
			string helpt="Array?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.TimeArray,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=false;
			block=new VariableBlock(helpt,pinlist);
			d.AddBlock(block);
			// The time array takes image 41, the same index as the time parameter entry in the
			// parent folder.
			d.ImageIndex=41;
			block.Identifier=1000;
			d.Save(arrayfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);
#endregion

			// Write sort.txt
			sw=null;
			// Same guarded write as before. The list holds the ten array names in creation order,
			// with no folder names prepended.
			try
			{
				sw=new StreamWriter(arrayfolder.FullName+"\\sort.txt");
				foreach (string s in initialize) sw.WriteLine(s);
				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				if (sw!=null) sw.Close();
			}

			// Create shared variables
			initialize.Clear();
			// "Condivise" is one of the three names listed in the parent's sort.txt, so this
			// folder is created under that exact name.
			System.IO.DirectoryInfo sharedfolder=new System.IO.DirectoryInfo(varfolder.FullName+"\\"+"Condivise");
			sharedfolder.Create();

			// Create shared bool variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Bool];
			string sharedname="SVBool?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Bool,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			// Shared entries use SharedVariableBlock and set HaveToConnect to true on the pin,
			// where the local entries set it to false. The block's text comes from sharedname.
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=4;
			block.Identifier=1000;
			// File names reuse the same TypeStrings texts as the top-level folder, but they land
			// in Condivise, so the two sets of files do not overwrite each other.
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create shared constant bool variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.BoolConst];
			sharedname="SVB?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.BoolConst,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=5;
			block.Identifier=1000;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create parameter bool variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.BoolParam];
			sharedname="SVB?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.BoolParam,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			// From the parameter entry onward, the shared sections save without assigning
			// Identifier, just as the matching local sections do.
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=6;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create word variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Word];
			sharedname="SVW?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Word,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=7;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned word variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.UWord];
			sharedname="SVUW?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.UWord,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=8;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create int variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Int];
			sharedname="SVI?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Int,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=9;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned int variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.UInt];
			sharedname="SVUI?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.UInt,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			// The remaining shared types repeat the local sequence of types and image indexes 7 to
			// 13, without the time types.
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=10;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create long variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Long];
			sharedname="SVL?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Long,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=11;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create unsigned long variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.ULong];
			sharedname="SVUL?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.ULong,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=12;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Create real variables
			d=new Diagram();
			name=Pin.TypeStrings[(int)Pin.Types.Float];
			sharedname="SVF?";
			pinlist.Clear();
			pinlist.Add(new Pin("Y",Pin.Types.Float,true,0,999,Pin.PinType.Input));
			((Pin) pinlist[0]).FixAllocation=true;
			((Pin) pinlist[0]).HaveToConnect=true;
			block=new SharedVariableBlock(sharedname,pinlist);
			d.AddBlock(block);
			d.ImageIndex=13;
			d.Save(sharedfolder.FullName+"\\"+name+".lib");
			initialize.Add(name);

			// Write sort.txt
			sw=null;
			try
			{
				// The shared sort.txt lists its ten entry names in creation order.
				sw=new StreamWriter(sharedfolder.FullName+"\\sort.txt");
				foreach (string s in initialize) sw.WriteLine(s);
				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				if (sw!=null) sw.Close();
			}

			// Create statics variables
			initialize.Clear();
			// The sharedfolder variable is reused to point at "Statiche". From here on, every save
			// and the final sort.txt go to that folder, not Condivise.
			sharedfolder=new System.IO.DirectoryInfo(varfolder.FullName+"\\"+"Statiche");
			sharedfolder.Create();

			// Create fixed bool variables
			d=new Diagram();
			name="Bool";
			// Fixed-address entries are built by FixedCustomAddressBlock.CreateLibrary instead of
			// a pin list, so pinlist is not touched in this section. The display and file name is
			// a literal here, not taken from TypeStrings.
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Bool,name,"000000H:0",0,0,true));
			d.ImageIndex=4;
			// In this section the name is recorded before Save. If Save threw, the exception would
			// leave the method before sort.txt is written, so the list order is still creation
			// order.
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed byte variables
			d=new Diagram();
			name="Byte";
			// The Pin.Types argument and the literal name are passed separately. The file is named
			// from the literal, so it is saved as "Byte.lib" whatever type value is given.
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.BoolConst,name,"000000H",0,0,true));
			d.ImageIndex=5;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed sbyte variables
			d=new Diagram();
			name="Signed Byte";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.BoolParam,name,"000000H",0,0,true));
			d.ImageIndex=6;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed word variables
			d=new Diagram();
			name="Short";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Word,name,"000000H",0,0,true));
			d.ImageIndex=7;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed uword variables
			d=new Diagram();
			// Names that contain spaces become file names as they stand, for example "Unsigned
			// Short.lib", and appear the same way in sort.txt.
			name="Unsigned Short";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UWord,name,"000000H",0,0,true));
			d.ImageIndex=8;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed int variables
			d=new Diagram();
			name="Int";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Int,name,"000000H",0,0,true));
			d.ImageIndex=9;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed uint variables
			d=new Diagram();
			name="Unsigned Int";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.UInt,name,"000000H",0,0,true));
			d.ImageIndex=10;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed long variables
			d=new Diagram();
			name="Long";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Long,name,"000000H",0,0,true));
			d.ImageIndex=11;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed ulong variables
			d=new Diagram();
			name="Unsigned Long";
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.ULong,name,"000000H",0,0,true));
			d.ImageIndex=12;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Create fixed float variables
			d=new Diagram();
			name="Float";
			// Float is the last of the ten fixed entries, reusing image index 13 as in the other
			// folders.
			d.AddBlock(FixedCustomAddressBlock.CreateLibrary(Pin.Types.Float,name,"000000H",0,0,true));
			d.ImageIndex=13;
			initialize.Add(name);
			d.Save(sharedfolder.FullName+"\\"+name+".lib");

			// Write sort.txt
			sw=null;
			try
			{
				// The last listing names the ten fixed entries. Like the other three writes, its
				// errors are swallowed, and the method then returns normally.
				sw=new StreamWriter(sharedfolder.FullName+"\\sort.txt");
				foreach (string s in initialize) sw.WriteLine(s);
				sw.Flush();
			}
			catch
			{
			}
			finally
			{
				// Closing flushes and releases the file. With this write done, all four sort.txt
				// files have been attempted.
				if (sw!=null) sw.Close();
			}
		}
	}
}
