/*
 * Builds a folder tree of library files on disk. Each file is a Diagram holding a single block
 * that ties a name to a fixed memory address and bit, with a pin type, or holds a table-handling
 * code block. Folders are created with DirectoryInfo.Create, which also creates every missing
 * folder above them. A local StringCollection gathers names in the order they are added and is
 * then written to sort.txt. Because of that, the order of Add calls, and where the collection is
 * cleared, decides what each sort.txt lists. A writing error is swallowed, so a failed sort file
 * does not stop the rest of the tree from being built.
 */
using System.Collections.Specialized;
using System.IO;

using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for Library.
	/// </summary>
	public partial class Library
	{

		/// <summary>
		/// Lays out RTOS\Time, RTOS\Exchange\Master\Slot_1..Slot_8, RTOS\Exchange\Slave,
		/// RTOS\Digital Outputs and RTOS\Digital Inputs under parentdirectory, and fills them with
		/// one-block .lib files. Each file comes from FixedAddressBlock.CreateLibrary(type, name,
		/// label, address, bit, flag). Throughout, the flag is true for Time, In and Digital Inputs
		/// entries and false for Out and Digital Outputs entries. ImageIndex follows the pin type:
		/// 4 with BOOLINPUT, 5 with DIGITALINPUT, 8 with WORDINPUT and 7 with REALINPUT.
		/// </summary>
		private static void CreateFixDDCCompact(DirectoryInfo parentdirectory)
		{

			DirectoryInfo currentdirectory;
			DirectoryInfo subdirectory;
			int i;

			//Create RTOS directory
			currentdirectory=new DirectoryInfo(parentdirectory.FullName+@"\RTOS");
			// DirectoryInfo.Create does nothing if the folder already exists, so the method can
			// run over an existing tree.
			currentdirectory.Create();

			//Create Time directory
			subdirectory=new DirectoryInfo(currentdirectory.FullName+@"\Time");
			subdirectory.Create();
			
			// Collects names in the order they should appear in RTOS\Time\sort.txt; only names
			// passed to Add end up in that file.
			StringCollection files=new StringCollection();

            #region CreateLibraryFilesdDDCCompact
			
			//Create file lib

            string filename;
			// Time values sit one per byte from 792 upward, all at bit 0: Seconds 792, Minutes
			// 793, Hours 794, DayW 795, Day 796, Month 797, Year 798.
			filename="Seconds";
			Diagram d_fissi=new Diagram();
			d_fissi.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Seconds",792,0,true));
			d_fissi.ImageIndex=5;
			d_fissi.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Minutes";
			Diagram d_fissi1=new Diagram();
			d_fissi1.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Minutes",793,0,true));
			d_fissi1.ImageIndex=5;
			files.Add(filename);
			d_fissi1.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Hours";
			Diagram d_fissi2=new Diagram();
			d_fissi2.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Hours",794,0,true));
			d_fissi2.ImageIndex=5;
			files.Add(filename);
			d_fissi2.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Day";
			Diagram d_fissi3=new Diagram();
			d_fissi3.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Day",796,0,true));
			d_fissi3.ImageIndex=5;
			files.Add(filename);
			d_fissi3.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Month";
			Diagram d_fissi4=new Diagram();
			d_fissi4.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Month",797,0,true));
			d_fissi4.ImageIndex=5;
			files.Add(filename);
			d_fissi4.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Year";
			Diagram d_fissi5=new Diagram();
			d_fissi5.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"Year",798,0,true));
			d_fissi5.ImageIndex=5;
			files.Add(filename);
			d_fissi5.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="DayW";
			Diagram d_fissi6=new Diagram();
			// DayW's address 795 lies between Hours and Day, but it is added after Year, so
			// sort.txt follows the order of the Add calls, not the order of addresses.
			d_fissi6.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"DayW",795,0,true));
			d_fissi6.ImageIndex=5;
			files.Add(filename);
			d_fissi6.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 20ms";
			Diagram d_fissi7=new Diagram();
			// The clock entries all share byte 802 and differ only by bit: 20ms bit 0, 40ms bit 1,
			// 80ms bit 2, 320ms bit 4, 640ms bit 5, 1280ms bit 6.
			d_fissi7.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 20ms",802,0,true));
			d_fissi7.ImageIndex=4;
			files.Add(filename);
			d_fissi7.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 40ms";
			Diagram d_fissi8=new Diagram();
			d_fissi8.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 40ms",802,1,true));
			d_fissi8.ImageIndex=4;
			files.Add(filename);
			d_fissi8.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 80ms";
			Diagram d_fissi9=new Diagram();
			d_fissi9.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 80ms",802,2,true));
			d_fissi9.ImageIndex=4;
			files.Add(filename);
			d_fissi9.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 320ms";
			Diagram d_fissi10=new Diagram();
			d_fissi10.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 320ms",802,4,true));
			d_fissi10.ImageIndex=4;
			files.Add(filename);
			d_fissi10.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 640ms";
			Diagram d_fissi11=new Diagram();
			d_fissi11.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 640ms",802,5,true));
			d_fissi11.ImageIndex=4;
			files.Add(filename);
			d_fissi11.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="Clock 1280ms";
			Diagram d_fissi12=new Diagram();
			d_fissi12.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"CLOCK 1280ms",802,6,true));
			d_fissi12.ImageIndex=4;
			files.Add(filename);
			d_fissi12.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="PULSE 10ms 1Hz";
			Diagram d_fissi13=new Diagram();
			// The pulse is bit 2 of byte 801. HiCycle1 and HiCycle2 below use bits 3 and 4 of the
			// same byte.
			d_fissi13.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"PUL10ms1Hz",801,2,true));
			d_fissi13.ImageIndex=4;
			files.Add(filename);
			d_fissi13.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="InfCnt10ms";
			Diagram d_fissi14=new Diagram();
			// A word-typed entry that starts at 802 bit 0, the same address as the clock bits
			// above.
			d_fissi14.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.WORDINPUT,filename,"InfCnt10ms",802,0,true));
			d_fissi14.ImageIndex=8;
			d_fissi14.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="FirstCyclePrg";
			Diagram d_fissi15=new Diagram();
			// FirstCyclePrg is read as a whole byte at address 800.
			d_fissi15.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"FirstCyclePrg",800,0,true));
			d_fissi15.ImageIndex=5;
			files.Add(filename);
			d_fissi15.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="HiCycle1";
			Diagram d_fissi16=new Diagram();
			d_fissi16.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"HiCycle1",801,3,true));
			d_fissi16.ImageIndex=4;
			files.Add(filename);
			d_fissi16.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="HiCycle2";
			Diagram d_fissi17=new Diagram();
			d_fissi17.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,"HiCycle2",801,4,true));
			d_fissi17.ImageIndex=4;
			files.Add(filename);
			d_fissi17.Save(subdirectory.FullName+@"\"+filename+".lib");

			//Creio la root Exchange

			currentdirectory=new DirectoryInfo(currentdirectory.FullName+@"\Exchange");
			currentdirectory.Create();

			//Creeo Master
			subdirectory=new DirectoryInfo(currentdirectory.FullName+@"\Master");
			subdirectory.Create();

			StreamWriter sw=null;
			try
			{
				//Creo il file master txt con l'ordine delle variabili create.
                
				sw=new StreamWriter(currentdirectory.Parent.FullName+@"\Time\"+@"sort.txt");
				foreach(string file in files)
				{
					sw.WriteLine(file);
				}
				sw.Flush();
			}
			catch 
			{
			}
			finally
			{
				// If the StreamWriter constructor throws, sw stays null and nothing is closed.
				// Otherwise Close runs even when a write failed, after the empty catch has
				// swallowed the error.
				if (sw != null) 
				{
					sw.Close();
				}
			}

			// The sort list for Time has already been written at this point, so the collection
			// is reset before the slot and slave files start adding their own names.
			files.Clear();

			files=new System.Collections.Specialized.StringCollection();
			
			DirectoryInfo currentdirectory_m;
			DirectoryInfo subdirectoryIn_m, subdirectoryOut_m;

			// slotc runs 0..7 while folder and file names use slotc+1. Each slot takes 8
			// consecutive addresses: inputs from 1428 + slotc*8 and outputs from 1536 + slotc*8.
			// For Slot_3 (slotc 2) that gives inputs 1444..1451 and outputs 1552..1559.
			for(int slotc=0;slotc<8;slotc++)
			{
				currentdirectory_m = new DirectoryInfo(subdirectory.FullName + @"\Slot_" + (slotc+1).ToString());
				currentdirectory_m.Create();

				// Bytes and Bit are never created directly; creating their In and Out children
				// below builds them, because Create makes every missing folder in the path.
				DirectoryInfo bytes = new DirectoryInfo(currentdirectory_m.FullName+@"\Bytes");

				subdirectoryIn_m = new DirectoryInfo(bytes.FullName + @"\In");
				subdirectoryIn_m.Create();

				subdirectoryOut_m = new DirectoryInfo(bytes.FullName + @"\Out");
				subdirectoryOut_m.Create();

				DirectoryInfo bit = new DirectoryInfo(currentdirectory_m.FullName+@"\Bit");

				DirectoryInfo subdirectoryIn1_m=new DirectoryInfo(bit.FullName + @"\In");
				subdirectoryIn1_m.Create();

				DirectoryInfo subdirectoryOut1_m=new DirectoryInfo(bit.FullName + @"\Out");
				subdirectoryOut1_m.Create();


                #region CreateBitLibraryFilesFixDDCCompact
				//bit 
				for(i=0;i<8;i++)
				{
					// First byte of the slot, one file per bit. For Slot_2, S2_I_B0_Bit3 reads
					// 1436 bit 3, and S2_O_B0_Bit3 writes 1544 bit 3.
					filename = "S" + (slotc+1).ToString()+ "_I_B0_Bit" + i.ToString();
					Diagram d_fissi18=new Diagram();
					d_fissi18.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(1428 + slotc*8),((byte) i),true));
					d_fissi18.ImageIndex=4;
					files.Add(filename);
					d_fissi18.Save(subdirectoryIn1_m.FullName+@"\"+filename+".lib");

					filename = "S" + (slotc+1).ToString()+ "_O_B0_Bit" + i.ToString();
					Diagram d_fissi19=new Diagram();
					d_fissi19.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(1536 + slotc*8),((byte) i),false));
					d_fissi19.ImageIndex=4;
					files.Add(filename);
					d_fissi19.Save(subdirectoryOut1_m.FullName+@"\"+filename+".lib");
				}

				// Same as the loop above for the slot's second byte, offset +1. For Slot_2 that is
				// 1437 for inputs and 1545 for outputs.
				for(i=0;i<8;i++)
				{
					filename = "S" + (slotc+1).ToString()+ "_I_B1_Bit" + i.ToString();
					Diagram d_fissi18=new Diagram();
					d_fissi18.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(1428 + slotc*8+1),((byte) i),true));
					d_fissi18.ImageIndex=4;
					files.Add(filename);
					d_fissi18.Save(subdirectoryIn1_m.FullName+@"\"+filename+".lib");

					filename = "S" + (slotc+1).ToString()+ "_O_B1_Bit" + i.ToString();
					Diagram d_fissi19=new Diagram();
					d_fissi19.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(1536 + slotc * 8 + 1),((byte) i),false));
					d_fissi19.ImageIndex=4;
					files.Add(filename);
					d_fissi19.Save(subdirectoryOut1_m.FullName+@"\"+filename+".lib");
				}

				filename = "S" + (slotc+1).ToString()+ "_RunProg";
				Diagram d_fissi20=new Diagram();
				// RunProg points at output byte 1536 + slotc*8 + 1, bit 7, the same byte and bit
				// as S#_O_B1_Bit7. For Slot_1 that is 1537 bit 7.
				d_fissi20.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,1536 + slotc*8+1,7,false));
				// Blocks[0] is the only block just added, so it is cast to FixedAddressBlock to
				// attach and show a remark before the diagram is saved.
				d_fissi20.ImageIndex=4;
				((FixedAddressBlock)(d_fissi20.Blocks[0])).Remark="Run Prog allo Slave " + (slotc+1).ToString();
				((FixedAddressBlock)(d_fissi20.Blocks[0])).ShowRemark=true;
				files.Add(filename);
				d_fissi20.Save(subdirectoryOut1_m.FullName+@"\"+filename+".lib");
				#endregion
				
                #region CreateByteLibraryFilesFixDDCCompact
				// Whole-byte entries for all eight bytes of the slot, at bit 0: input byte i at
				// 1428 + slotc*8 + i and output byte i at 1536 + slotc*8 + i. Bytes 0 and 1 are
				// the same addresses as the bit entries above.
				for(i=0;i<8;i++)
				{
					filename = "S" + (slotc+1).ToString()+ "_I_B"+i.ToString();
					Diagram d_fissi22=new Diagram();
					d_fissi22.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,filename,(1428 + i+ slotc*8),0,true));
					d_fissi22.ImageIndex=5;
					files.Add(filename);
					d_fissi22.Save(subdirectoryIn_m.FullName+@"\"+filename+".lib");

					filename = "S" + (slotc+1).ToString()+ "_O_B"+i.ToString();
					Diagram d_fissi23=new Diagram();
					d_fissi23.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,filename,(1536 + i + slotc * 8),0,false));
					d_fissi23.ImageIndex=5;
					files.Add(filename);
					d_fissi23.Save(subdirectoryOut_m.FullName+@"\"+filename+".lib");
				}

				#endregion
                
				// UShort and Short, like Bytes and Bit, are created through their In and Out
				// children.
				DirectoryInfo sword = new DirectoryInfo(currentdirectory_m.FullName+@"\UShort");

				subdirectoryIn_m = new DirectoryInfo(sword.FullName + @"\In");
				subdirectoryIn_m.Create();

				subdirectoryOut_m = new DirectoryInfo(sword.FullName + @"\Out");
				subdirectoryOut_m.Create();

				DirectoryInfo lword = new DirectoryInfo(currentdirectory_m.FullName+@"\Short");

				DirectoryInfo subdirectory3_m=new DirectoryInfo(lword.FullName + @"\In");
				subdirectory3_m.Create();

				DirectoryInfo subdirectory4_m=new DirectoryInfo(lword.FullName + @"\Out");
				subdirectory4_m.Create();

				// l1 advances in step with j and only supplies the number in the W and SW names.
				// It is reset to 0 before the second loop so both loops number 0..3.
				int l1=0;
                #region CreateUShortLibraryFilesFixDDCCompact

				// The four words cover the slot's 8 bytes in pairs, at offset j*2. For Slot_1, the
				// inputs are 1428, 1430, 1432 and 1434, and the outputs are 1536, 1538, 1540 and
				// 1542.
				for(int j=0;j<4;j++)
				{
					filename = "S" + (slotc+1).ToString()+ "_I_W" + l1.ToString();
					Diagram d_fissi24=new Diagram();
					d_fissi24.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.WORDINPUT,filename,filename,(1428 + j*2 + slotc*8),0,true));
					d_fissi24.ImageIndex=8;
					files.Add(filename);
					d_fissi24.Save(subdirectoryIn_m.FullName+@"\"+filename+".lib");

					filename = "S" + (slotc+1).ToString()+ "_O_W" + l1.ToString();
					Diagram d_fissi25=new Diagram();
					d_fissi25.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.WORDINPUT,filename,filename,(1536 + j*2 + slotc*8),0,false));
					d_fissi25.ImageIndex=8;
					files.Add(filename);
					d_fissi25.Save(subdirectoryOut_m.FullName+@"\"+filename+".lib");
					l1++;
				}

				l1=0;

				for(int j=0;j<4;j++)
				{
					filename = "S" + (slotc+1).ToString()+ "_I_SW" + l1.ToString();
					Diagram d_fissi26=new Diagram();
					// The SW entries reuse the exact addresses of the W entries, but with
					// REALINPUT type, and are saved under Short instead of UShort.
					d_fissi26.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.REALINPUT,filename,filename,(1428 + j*2 + slotc*8),0,true));
					d_fissi26.ImageIndex=7;
					d_fissi26.Save(subdirectory3_m.FullName+@"\"+filename+".lib");
					// Here Add follows Save, unlike the other entries; the position in the list is
					// the same either way.
					files.Add(filename);

					filename = "S" + (slotc+1).ToString()+ "_O_SW" + l1.ToString();
					Diagram d_fissi27=new Diagram();
					d_fissi27.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.REALINPUT,filename,filename,(1536 + j*2 + slotc*8),0,false));
					d_fissi27.ImageIndex=7;
					d_fissi27.Save(subdirectory4_m.FullName+@"\"+filename+".lib");
					files.Add(filename);
					l1++;
				}
				#endregion
			}
			
			// currentdirectory is still RTOS\Exchange, so Slave sits beside Master. The slave area
			// has no per-slot offset.
			currentdirectory_m = new DirectoryInfo(currentdirectory.FullName + @"\Slave");
			currentdirectory_m.Create();

		
			DirectoryInfo currentdirectory_m1 = new DirectoryInfo(currentdirectory_m.FullName+@"\Bit");

			DirectoryInfo subdirectoryBitIn_m = new DirectoryInfo(currentdirectory_m1.FullName + @"\In");
			subdirectoryBitIn_m.Create();

			DirectoryInfo subdirectoryBitOut_m = new DirectoryInfo(currentdirectory_m1.FullName + @"\Out");
			subdirectoryBitOut_m.Create();

			DirectoryInfo currentdirectory_m2 = new DirectoryInfo(currentdirectory_m.FullName+@"\Bytes");

			subdirectoryIn_m = new DirectoryInfo(currentdirectory_m2.FullName + @"\In");
			subdirectoryIn_m.Create();

			subdirectoryOut_m = new DirectoryInfo(currentdirectory_m2.FullName + @"\Out");
			subdirectoryOut_m.Create();

            #region Create16LibraryFilesFixDDCCompact
			// Eight slave bytes: input byte j1 at 783 + j1 (783..790) and output byte j1 at 774 +
			// j1 (774..781). Each byte gets a file per bit plus a whole-byte file.
			for(int j1=0;j1<8;j1++)
			{
             
				
				for(int j=0;j<8;j++)
				{
					filename = "SL_I_B" + j1.ToString()+"_Bit" + j.ToString();
					Diagram diag1=new Diagram();
					diag1.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(783 + j1),((byte) j),true));
					diag1.ImageIndex=4;
					files.Add(filename);
					diag1.Save(subdirectoryBitIn_m.FullName+@"\"+filename+".lib");

					filename = "SL_O_B" + j1.ToString()+"_Bit" + j.ToString();
					Diagram diag2=new Diagram();
					diag2.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,(774 + j1),((byte) j),false));
					diag2.ImageIndex=4;
					files.Add(filename);
					diag2.Save(subdirectoryBitOut_m.FullName+@"\"+filename+".lib");
				}

				filename = "RunMaster";
				Diagram d_fissi21=new Diagram();
				// RunMaster reads input 784 bit 7, the same byte and bit as SL_I_B1_Bit7.
				d_fissi21.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BOOLINPUT,filename,filename,784,7,true));
				d_fissi21.ImageIndex=4;
				((FixedAddressBlock)(d_fissi21.Blocks[0])).Remark="Run Prog dal Master";
				((FixedAddressBlock)(d_fissi21.Blocks[0])).ShowRemark=true;
				files.Add(filename);
				d_fissi21.Save(subdirectoryBitIn_m.FullName+@"\"+filename+".lib");

			
				filename = "SL_I_B" + j1.ToString();
				Diagram d_fissi28=new Diagram();
				// Whole-byte slave entries at bit 0, on the same addresses as the bit entries of
				// this j1.
				d_fissi28.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,filename,(783 + j1),0,true));
				d_fissi28.ImageIndex=5;
				files.Add(filename);
				d_fissi28.Save(subdirectoryIn_m.FullName+@"\"+filename+".lib");
				
				filename = "SL_O_B" + j1.ToString();
				Diagram d_fissi29=new Diagram();
				d_fissi29.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,filename,(774 + j1),0,false));
				d_fissi29.ImageIndex=5;
				files.Add(filename);
				d_fissi29.Save(subdirectoryOut_m.FullName+@"\"+filename+".lib");
			}
			#endregion
			
			currentdirectory_m1 = new DirectoryInfo(currentdirectory_m.FullName+@"\UShort");

			subdirectoryIn_m = new DirectoryInfo(currentdirectory_m1.FullName + @"\In");
			subdirectoryIn_m.Create();

			subdirectoryOut_m = new DirectoryInfo(currentdirectory_m1.FullName + @"\Out");
			subdirectoryOut_m.Create();
			
			currentdirectory_m2 = new DirectoryInfo(currentdirectory_m.FullName+@"\Short");

			DirectoryInfo subdirectoryIn_m1=new DirectoryInfo(currentdirectory_m2.FullName + @"\In");
			subdirectoryIn_m1.Create();

			DirectoryInfo subdirectoryOut_m1=new DirectoryInfo(currentdirectory_m2.FullName + @"\Out");
			subdirectoryOut_m1.Create();
			
            #region Create4LibraryFilesFixDDCCompact
			// Slave words pair up bytes at j*2: inputs 783, 785, 787 and 789, and outputs 774,
			// 776, 778 and 780.
			for(int j=0;j<4;j++)
			{
				filename = "SL_I_W" + j.ToString();
				Diagram d_fissi30=new Diagram();
				d_fissi30.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.WORDINPUT,filename,filename,(783 + j*2),0,true));
				d_fissi30.ImageIndex=8;
				files.Add(filename);
				d_fissi30.Save(subdirectoryIn_m.FullName+@"\"+filename+".lib");

				filename = "SL_O_W" + j.ToString();
				Diagram d_fissi31=new Diagram();
				d_fissi31.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.WORDINPUT,filename,filename,(774 + j*2),0,false));
				d_fissi31.ImageIndex=8;
				files.Add(filename);
				d_fissi31.Save(subdirectoryOut_m.FullName+@"\"+filename+".lib");
			}

			for(int j=0;j<4;j++)
			{
				filename = "SL_I_SW" + j.ToString();
				Diagram d_fissi32=new Diagram();
				// Same addresses as the slave W entries, but typed REALINPUT and saved under
				// Short.
				d_fissi32.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.REALINPUT,filename,filename,(783 + j*2),0,true));
				d_fissi32.ImageIndex=7;
				d_fissi32.Save(subdirectoryIn_m1.FullName+@"\"+filename+".lib");
				files.Add(filename);

				filename = "SL_O_SW" + j.ToString();
				Diagram d_fissi33=new Diagram();
				d_fissi33.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.REALINPUT,filename,filename,(774 + j*2),0,false));
				d_fissi33.ImageIndex=7;
				d_fissi33.Save(subdirectoryOut_m1.FullName+@"\"+filename+".lib");
				files.Add(filename);
			}
			#endregion
			
			//Create directory DO
			currentdirectory=new DirectoryInfo(parentdirectory.FullName+@"\RTOS\Digital Outputs");
			currentdirectory.Create();

			// Clears the Master and Slave names, which no sort.txt is written for, so the list
			// that follows starts with the Digital Outputs names.
			files.Clear();
			
			//dato che le aree di memoria cambiano da versione a versione, ne ho una sola nel codice
			DDCCompact slv=new DDCCompact();

            #region CreateLibDOFilesFixDDCCompact
			//Create file lib
			filename="INT_DO1_DO8";
			// The output and input areas come from fields of the DDCCompact instance instead of
			// literals. d_fissi, declared for Seconds, is reused for a new diagram.
			d_fissi=new Diagram();
			d_fissi.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"INT_DO1_DO8",slv.INTERNAL_DOAREA_ADDRESS,0,false));
			d_fissi.ImageIndex=5;
			files.Add(filename);
			d_fissi.Save(currentdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="EXT_DO1_DO8";
			Diagram d_fissi1_1=new Diagram();
			// The external outputs take one byte per file at DOAREA_ADDRESS + 0, +1, +2 and +3,
			// each read whole at bit 0.
			d_fissi1_1.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DO1_DO8",slv.DOAREA_ADDRESS,0,false));
			d_fissi1_1.ImageIndex=5;
			files.Add(filename);
			d_fissi1_1.Save(currentdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="EXT_DO9_DO16";
			Diagram d_fissi1_2=new Diagram();
			d_fissi1_2.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DO9_DO16", slv.DOAREA_ADDRESS + 1 ,0,false));
			d_fissi1_2.ImageIndex=5;
			files.Add(filename);
			d_fissi1_2.Save(currentdirectory.FullName+@"\"+filename+".lib");
			
			//Create file lib
			filename="EXT_DO16_DO23";
			Diagram d_fissi1_3=new Diagram();
			d_fissi1_3.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DO16_DO23", slv.DOAREA_ADDRESS + 2,0,false));
			d_fissi1_3.ImageIndex=5;
			files.Add(filename);
			d_fissi1_3.Save(currentdirectory.FullName+@"\"+filename+".lib");
			
			//Create file lib
			filename="EXT_DO24_DO32";
			Diagram d_fissi1_4=new Diagram();
			d_fissi1_4.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DO24_DO32", slv.DOAREA_ADDRESS + 3,0,false));
			d_fissi1_4.ImageIndex=5;
			files.Add(filename);
			d_fissi1_4.Save(currentdirectory.FullName+@"\"+filename+".lib");
			#endregion
			
			//Create directory DI
			currentdirectory=new DirectoryInfo(parentdirectory.FullName+@"\RTOS\Digital Inputs");
			currentdirectory.Create();

            #region CreateLibDIsFilesFixDDCCompact
			//Create file lib
			filename="INT_DI1_DI8";
			d_fissi=new Diagram();
			// The internal input byte comes from INTERNAL_DIAREA_ADDRESS and the external ones
			// from DIAREA_ADDRESS upward, mirroring the output layout with the flag set to true.
			d_fissi.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"INT_DI1_DI8",slv.INTERNAL_DIAREA_ADDRESS,0,true));
			d_fissi.ImageIndex=5;
			files.Add(filename);
			d_fissi.Save(currentdirectory.FullName+@"\"+filename+".lib");

			//Create file lib
			filename="EXT_DI1_DI8";
			Diagram d_fissi2_1=new Diagram();
			d_fissi2_1.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DI1_DI8",slv.DIAREA_ADDRESS,0,true));
			d_fissi2_1.ImageIndex=5;
			files.Add(filename);
			d_fissi2_1.Save(currentdirectory.FullName+@"\"+filename+".lib");

			filename="EXT_DI1_DI8";
			Diagram d_fissi6a=new Diagram();
			d_fissi6a.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DI1_DI8",slv.DIAREA_ADDRESS,0,true));
			d_fissi6a.ImageIndex=5;
			files.Add(filename);
			d_fissi6a.Save(currentdirectory.FullName+@"\"+filename+".lib");

			// The remaining external input bytes follow at DIAREA_ADDRESS + 1, +2 and +3.
			filename="EXT_DI9_DI16";
			Diagram d_fissi2_2=new Diagram();
			d_fissi2_2.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DI9_DI16", slv.DIAREA_ADDRESS + 1,0,true));
			d_fissi2_2.ImageIndex=5;
			files.Add(filename);
			d_fissi2_2.Save(currentdirectory.FullName+@"\"+filename+".lib");

			filename="EXT_DI17_DI23";
			Diagram d_fissi2_3=new Diagram();
			d_fissi2_3.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DI17_DI23", slv.DIAREA_ADDRESS + 2,0,true));
			d_fissi2_3.ImageIndex=5;
			files.Add(filename);
			d_fissi2_3.Save(currentdirectory.FullName+@"\"+filename+".lib");

			filename="EXT_DI23_DI32";
			Diagram d_fissi2_4=new Diagram();
			d_fissi2_4.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DIGITALINPUT,filename,"EXT_DI23_DI32", slv.DIAREA_ADDRESS + 3,0,true));
			d_fissi2_4.ImageIndex=5;
			files.Add(filename);
			d_fissi2_4.Save(currentdirectory.FullName+@"\"+filename+".lib");
			#endregion
			
			// files was not cleared after the output block, so this sort.txt lists the Digital
			// Outputs names followed by the Digital Inputs names. It is written only to the
			// Digital Inputs folder, which currentdirectory points to now.
			sw=null;
			try
			{
				//Creo il file sort
				sw=new StreamWriter(currentdirectory.FullName+@"\"+@"sort.txt");
				foreach(string file in files)
				{
					sw.WriteLine(file);
				}
				sw.Flush();
			}
			catch 
			{
			}
			finally
			{
				if (sw != null) 
				{
					sw.Close();
				}
			}

		}


		/// <summary>
		/// Creates parentdirectory\Manipolazione Tabelle with five LibBlockDiagram files, one per
		/// MoveDataBlockC.MoveDataTypes value used here, each with help text. It then writes their
		/// names, in creation order, to sort.txt in the same folder.
		/// </summary>
		private static void CreateDrumsDDCCompact(DirectoryInfo parentdirectory)
		{
			StringCollection files=new StringCollection();
			CodeBlock cblopt;
			string namefile;

			//Create ManipolazioneTabelle directory
			DirectoryInfo subdirectory=new DirectoryInfo(parentdirectory.FullName+@"\Manipolazione Tabelle");
			subdirectory.Create();
			
			//Create file lib
			Diagram d_fissi=new LibBlockDiagram();
			// The name comes from the application's resource strings and serves as both the .lib
			// file name and the sort.txt entry, so the two always match.
			namefile=App.Resources.GetString("BLOCK_MOVEDATA1_TABLESEQUENCER");
			((LibBlockDiagram)d_fissi).Help=PLCSketch.Resources.ResStrings.HELP_TABLESEQUENCER;
			// CreateForLibrary builds the block for the given table operation, and that one block
			// is the whole diagram. The help text is set through a cast, because d_fissi is typed
			// as Diagram but built as a LibBlockDiagram.
			cblopt=MoveDataBlockC.CreateForLibrary(MoveDataBlockC.MoveDataTypes.TABLESEQUENCER);
			d_fissi.AddBlock(cblopt);
			d_fissi.ImageIndex=29;
			d_fissi.Save(subdirectory.FullName+@"\"+namefile+".lib");
			// Add follows Save, so a name is listed only after its file has been written; a
			// throwing Save leaves the method before the name is added.
			files.Add(namefile);

			//Create file lib
			Diagram d_fissi1=new LibBlockDiagram();
			namefile=App.Resources.GetString("BLOCK_MOVEDATA1_FILLER");
			((LibBlockDiagram)d_fissi1).Help=PLCSketch.Resources.ResStrings.HELP_TABLEFILLER;
			cblopt=MoveDataBlockC.CreateForLibrary(MoveDataBlockC.MoveDataTypes.FILLER);
			d_fissi1.AddBlock(cblopt);
			d_fissi1.ImageIndex=29;
			d_fissi1.Save(subdirectory.FullName+@"\"+namefile+".lib");
			files.Add(namefile);

			//Create file lib
			Diagram d_fissi2=new LibBlockDiagram();
			namefile=App.Resources.GetString("BLOCK_MOVEDATA1_MOVE");
			((LibBlockDiagram)d_fissi2).Help=PLCSketch.Resources.ResStrings.HELP_TABLEMOVE;
			cblopt=MoveDataBlockC.CreateForLibrary(MoveDataBlockC.MoveDataTypes.MOVE);
			d_fissi2.AddBlock(cblopt);
			d_fissi2.ImageIndex=29;
			d_fissi2.Save(subdirectory.FullName+@"\"+namefile+".lib");
			files.Add(namefile);

			//Create file lib
			Diagram d_fissi3=new LibBlockDiagram();
			namefile=App.Resources.GetString("BLOCK_MOVEDATA1_MOVECLOCKED");
			((LibBlockDiagram)d_fissi3).Help=PLCSketch.Resources.ResStrings.HELP_TABLEMOVECLOCKED;
			cblopt=MoveDataBlockC.CreateForLibrary(MoveDataBlockC.MoveDataTypes.MOVECLOCKED);
			d_fissi3.AddBlock(cblopt);
			d_fissi3.ImageIndex=29;
			d_fissi3.Save(subdirectory.FullName+@"\"+namefile+".lib");
			files.Add(namefile);

			//Create file lib
			Diagram d_fissi4=new LibBlockDiagram();
			namefile=App.Resources.GetString("BLOCK_MOVEDATA1_MOVECLOCKEDONE");
			((LibBlockDiagram)d_fissi4).Help=PLCSketch.Resources.ResStrings.HELP_TABLEMOVECLOCKEDDONE;
			cblopt=MoveDataBlockC.CreateForLibrary(MoveDataBlockC.MoveDataTypes.MOVECLOCKEDONE);
			d_fissi4.AddBlock(cblopt);
			d_fissi4.ImageIndex=29;
			d_fissi4.Save(subdirectory.FullName+@"\"+namefile+".lib");
			files.Add(namefile);

			//Creeo il file di sort delle variabili create.
			StreamWriter sw=null;
			// Same write pattern as above: any error is swallowed and the finally block closes the
			// writer if it was opened.
			try
			{
				//Create sort file
				sw=new StreamWriter(subdirectory.FullName+@"\"+@"sort.txt");
				foreach(string file in files)
				{
					sw.WriteLine(file);
				}
				sw.Flush();
			}
			catch 
			{
			}
			finally
			{
				if (sw != null) 
				{
					sw.Close();
				}
			}
			
			files.Clear();
		}
		#endregion
	}
}
