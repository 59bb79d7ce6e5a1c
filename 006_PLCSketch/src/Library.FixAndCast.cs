/*
 * Builds the default block library on disk. Each entry is a diagram holding exactly one block,
 * saved as "<name>.lib" inside a category folder under the given parent directory. CreateFix
 * writes the RTOS tree, where every block is tied to a fixed PLC memory address and, for bit
 * entries, a bit index. CreateCast writes the Operatori tree of split, type-change, move and
 * constructor blocks, each with a help text from the resources. Both methods create each folder
 * before saving into it. For some folders they also write a sort.txt that lists the entry names in
 * the order they were added.
 */
using System;
using System.IO;
using RalroVio.Controls;
using PLCSketch;
using System.Collections.Specialized;

namespace PLCSketch
{
    public partial class Library
    {
        /// <summary>
        /// Writes the RTOS library tree. It goes one category folder at a time: create the folder,
        /// save one single-block diagram per entry, and for some folders write sort.txt from
        /// filelist. Every path is built by string concatenation with a hard-coded backslash
        /// separator.
        /// </summary>
        private static void CreateFix (DirectoryInfo parentdirectory)
        {
           // parentdirectory must be non-null, since its FullName is read directly; the result is
           // "<parent>\RTOS".
           DirectoryInfo dir =   new DirectoryInfo(parentdirectory.FullName + @"\RTOS");
           // DirectoryInfo.Create does nothing when the folder already exists, so a second run
           // saves into the same tree rather than failing.
           dir.Create();

           DirectoryInfo  tempdir;
           // This PLC instance is only read here for DIAGNOSTIC_ADDRESS, further down.
           PLC cpu = new PLC();

           tempdir = new DirectoryInfo(dir.FullName + @"\Clock");
           tempdir.Create();

           string name;
           // Collects entry names for the current folder's sort.txt; each name is added just
           // before its file is saved, so the file lists names in creation order.
           StringCollection filelist = new StringCollection();
           // td is replaced by a fresh Diagram for every entry, so each .lib file holds only the
           // one block added to it.
           Diagram td;

             td = new Diagram();
             name = "Seconds";
             // The arguments are the pin type, the block name, the label, the address, the bit
             // index and a flag; BYTE entries always pass bit 0 because they read the whole byte.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Seconds", 721236, 0, true));
             // Image index 5 goes with every BYTE entry in this method, and 4 with every INPUT
             // (single-bit) entry.
             td.ImageIndex = 5;
             // The file name is the entry name plus ".lib", so the name must be a valid Windows
             // file name; here it gives "Seconds.lib" in the Clock folder.
             td.Save(tempdir.FullName + @"\" + name + ".lib");

              td = new Diagram();
             name = "Minutes";
             // The clock bytes sit at consecutive addresses: Seconds 721236, Minutes 721237, and
             // so on up to DayW at 721242.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Minutes", 721237, 0, true));
             td.ImageIndex = 5;
             // The order of Add calls here is the line order of the Clock folder's sort.txt.
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

      	     td = new Diagram();
             name = "Hours";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Hours", 721238, 0, true));
             td.ImageIndex = 5;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Day";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Day", 721239, 0, true));
             td.ImageIndex = 5; 
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Month";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Month", 721240, 0, true));
             td.ImageIndex = 5; 
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Year";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Year", 721241, 0, true));
             td.ImageIndex = 5; 
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "DayW";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DayW", 721242, 0, true));
             td.ImageIndex = 5;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Now";
             // The clock's six bytes from Seconds' address (second..year) as one DateTime, the time
             // stamp a data logger's T takes, with its own image index (43) instead of the byte icon (5).
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.DATETIME, name, "Now", 721236, 0, true));
             td.ImageIndex = 43;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");            

             td = new Diagram();
             name = "Clock 20ms";
             // INPUT entries select one bit of an address: 20ms, 40ms and 80ms are bits 0, 1 and 2
             // of 190466.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 20ms", 190466, 0, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 40ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 40ms", 190466, 1, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 80ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 80ms", 190466, 2, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 100ms";
             // The slower clocks use address 190468: 100ms, 200ms, 400ms, 1600ms and 3200ms take
             // bits 0, 1, 2, 4 and 5 in that order.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 100ms", 190468, 0, true));
             td.ImageIndex = 4;
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 200ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 200ms", 190468, 1, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 400ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 400ms", 190468, 2, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 1600ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 1600ms", 190468, 4, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 2sec";
             // This reads bit 0 of the same address as the Seconds byte; 4sec and 8sec further
             // down take bits 1 and 2 of it.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 2sec", 721236, 0, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 3200ms";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 3200ms", 190468, 5, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 4sec";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 4sec", 721236, 1, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 8sec";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 8sec", 721236, 2, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             // The file name ("Clock 2 min") and the label ("CLOCK 2min") are passed separately
             // and need not match; the file becomes "Clock 2 min.lib".
             name = "Clock 2 min";
             // 2 min and 4 min are bits 0 and 1 of the Minutes address, 721237.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 2min", 721237, 0, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 4 min";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 4min", 721237, 1, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Clock 2day";
             // Clock 2day reads bit 0 of the DayW address, 721242.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "CLOCK 2day", 721242, 0, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "Off3thCycleRun";
             // The three cycle flags share address 193537: Off3thCycleRun is bit 6, On3thCycleRun
             // bit 5 and On2ndCycleRun bit 4.
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "Off3thCycleRun", 193537, 6, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "On3thCycleRun";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "On3thCycleRun", 193537, 5, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

             td = new Diagram();
             name = "On2ndCycleRun";
             td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "On2ndCycleRun", 193537, 4, true));
             td.ImageIndex = 4;
             filelist.Add(name);
             td.Save(tempdir.FullName + @"\" + name + ".lib");

            // The writer is declared outside the try block so that finally can close it whichever
            // way the try ends.
            StreamWriter swm = null;
            // The empty catch swallows any failure while writing sort.txt (path, access or I/O);
            // the .lib files already saved stay in place, and the method carries on with the next
            // folder.
            try
             {
                // Opening a StreamWriter on a path replaces any existing sort.txt instead of
                // appending to it.
                swm = new StreamWriter(tempdir.FullName + @"\sort.txt");

                foreach (string s in filelist)
                {
                    swm.WriteLine(s);
                }
                swm.Flush();
             }
            catch
            {

            }
            finally
            {
                // The null check covers the case where the constructor itself threw and no writer
                // was ever assigned.
                if (swm != null) swm.Close();
            }
            // Emptying the list keeps clock names out of any sort.txt written later.
            filelist.Clear();
            
            //Counters
            tempdir = new DirectoryInfo(dir.FullName + @"\Counters");
                   // The Counters and Diagnostic folders never add to filelist and get no
                   // sort.txt.
                   tempdir.Create();

                               td = new Diagram();
                     name = "Counter 10ms";
                     // This is the full byte at 190466, the same address whose bits 0–2 the
                     // 20/40/80ms clock entries read.
                     td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Count 10ms", 190466, 0, true));
                     td.ImageIndex = 5;
                     td.Save(tempdir.FullName + @"\" + name + ".lib");

                               td = new Diagram();
                     name = "Counter 50ms";
                     // It reads the whole byte at 190468, the address the 100ms to 3200ms clock
                     // bits come from.
                     td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "Count 50ms", 190468, 0, true));
                     td.ImageIndex = 5;
                     td.Save(tempdir.FullName + @"\" + name + ".lib");

            tempdir = new DirectoryInfo(dir.FullName + @"\Diagnostic");
            tempdir.Create();


                    td = new Diagram();
                    name = "D1";
                    // The D entries run downward through memory: D1 is DIAGNOSTIC_ADDRESS + 2, D2
                    // is + 1 and D3 is the base address itself.
                    td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "D1", cpu.DIAGNOSTIC_ADDRESS + 2, 0, true));
                    td.ImageIndex = 5;
                    td.Save(tempdir.FullName + @"\" + name + ".lib");

                    td = new Diagram();
                    name = "D2";
                    td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "D2", cpu.DIAGNOSTIC_ADDRESS + 1, 0, true));
                    td.ImageIndex = 5;
                    td.Save(tempdir.FullName + @"\" + name + ".lib");

                    td = new Diagram();
                    name = "D3";
                    td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "D3", cpu.DIAGNOSTIC_ADDRESS, 0, true));
                    td.ImageIndex = 5;
                    td.Save(tempdir.FullName + @"\" + name + ".lib");


     tempdir = new DirectoryInfo(dir.FullName + @"\Digital Outputs");
            tempdir.Create();
            filelist.Clear();

            // A second PLC instance supplies the area base addresses for outputs, events and
            // inputs.
            PLC plccpu = new PLC();
                 td = new Diagram();
                 name = "DO1_D8";
                 // The last argument is false for the Digital Outputs and Events entries and true
                 // for every other entry in this method.
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO1_8", plccpu.DOAREA_ADDRESS, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                  td = new Diagram();
                 name = "DO9_D16";
                 // Each offset from DOAREA_ADDRESS is one byte of eight outputs: offset n covers
                 // outputs 8n+1 to 8n+8, so + 1 gives 9–16 and + 5 gives 41–48. The label drops
                 // the second "D" used in the file name.
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO9_16", plccpu.DOAREA_ADDRESS + 1, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                  td = new Diagram();
                 name = "DO17_D24";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO17_24", plccpu.DOAREA_ADDRESS + 2, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "DO25_D32";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO25_32", plccpu.DOAREA_ADDRESS + 3, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "DO33_D40";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO33_40", plccpu.DOAREA_ADDRESS + 4, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "DO41_D48";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DO41_48", plccpu.DOAREA_ADDRESS + 5, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");



            tempdir = new DirectoryInfo(dir.FullName + @"\Events");
            tempdir.Create();

            // A new collection gives the Events folder an empty list for its sort.txt.
            filelist = new StringCollection();
                 td = new Diagram();
                 name = "EV1_8";
                 // Events take eight consecutive bytes from ALARMSAREA_ADDRESS (+ 0 to + 7), which
                 // covers EV1 to EV64 in groups of eight.
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV1_8", plccpu.ALARMSAREA_ADDRESS, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                  td = new Diagram();
                 name = "EV9_16";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV9_16", plccpu.ALARMSAREA_ADDRESS + 1, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                  td = new Diagram();
                 name = "EV17_24";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV17_24", plccpu.ALARMSAREA_ADDRESS + 2, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "EV25_32";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV25_32", plccpu.ALARMSAREA_ADDRESS + 3, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "EV33_40";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV33_40", plccpu.ALARMSAREA_ADDRESS + 4, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "EV41_48";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV41_48", plccpu.ALARMSAREA_ADDRESS + 5, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "EV49_56";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV49_56", plccpu.ALARMSAREA_ADDRESS + 6, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                 td = new Diagram();
                 name = "EV57_64";
                 td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "EV57_64", plccpu.ALARMSAREA_ADDRESS + 7, 0, false));
                 td.ImageIndex = 5;
                 filelist.Add(name);
                 td.Save(tempdir.FullName + @"\" + name + ".lib");

                StreamWriter sw = null;
            try
             {
                // As with the clock list, this overwrites any earlier sort.txt in Events, and any
                // failure falls into the empty catch below.
                sw = new StreamWriter(tempdir.FullName + @"\sort.txt");

                foreach (string s in filelist)
                {
                    sw.WriteLine(s);
                }
                sw.Flush();
             }
            catch
            {

            }
            finally
            {
                if (sw != null) sw.Close();
            }
            // Clearing the list here means the Digital Inputs sort.txt holds only input names.
            filelist.Clear();

            tempdir = new DirectoryInfo(dir.FullName + @"\Digital Inputs");
            tempdir.Create();

                        td = new Diagram();
                        name = "DI1_D8";
                        // Input bytes follow the same layout as the outputs: DIAREA_ADDRESS + n
                        // holds inputs 8n+1 to 8n+8. Unlike the outputs, they pass true as the
                        // last argument.
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI1_8", plccpu.DIAREA_ADDRESS, 0, true));
                        td.ImageIndex = 5;
                        filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

                        td = new Diagram();
                        name = "DI9_D16";
                         td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI9_16", plccpu.DIAREA_ADDRESS + 1, 0, true));
                        td.ImageIndex = 5;
                        filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

                        td = new Diagram();
                        name = "DI17_D24";
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI17_24", plccpu.DIAREA_ADDRESS + 2, 0, true));
                        td.ImageIndex = 5;
                       filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

                        td = new Diagram();
                        name = "DI25_D32";
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI25_32", plccpu.DIAREA_ADDRESS + 3, 0, true));
                        td.ImageIndex = 5;
                        filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

                        td = new Diagram();
                        name = "DI33_D40";
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI33_40", plccpu.DIAREA_ADDRESS + 4, 0, true));
                        td.ImageIndex = 5;
                        filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

                        td = new Diagram();
                        name = "DI41_D48";
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.BYTE, name, "DI41_48", plccpu.DIAREA_ADDRESS + 5, 0, true));
                        td.ImageIndex = 5;
                        filelist.Add(name);
                        td.Save(tempdir.FullName + @"\" + name + ".lib");

            // sw still refers to the Events writer, which is already closed. Resetting it to null
            // means that if opening the new file fails, finally skips the Close instead of acting
            // on the old writer.
            sw = null;
            try
             {
                // This writes sort.txt into the Digital Inputs folder, because tempdir was
                // switched to that folder above.
                sw = new StreamWriter(tempdir.FullName + @"\sort.txt");

                foreach (string s in filelist)
                {
                    sw.WriteLine(s);
                }
                sw.Flush();
             }
            catch
            {

            }
            finally
            {
                if (sw != null) sw.Close();
            }

           // The Status folder gets no sort.txt, and no Status names are ever added to filelist.
           tempdir = new DirectoryInfo(dir.FullName + @"\Status");
            tempdir.Create();

                        td = new Diagram();
                        name = "Overflow";
                        // Overflow is bit 0 of address 193538.
                        td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "OVFW", 193538, 0, true));
                        td.ImageIndex = 4;
                        td.Save(tempdir.FullName + @"\" + name + ".lib");
                        // A byte counter is enough for eight passes (0 to 7), and each pass makes
                        // one entry for one bit of address 193539.
                        for (byte i = 0; i < 8; i++)
                        {
                            td = new Diagram();
                            name = "User Status " + i.ToString();
                            // For i = 3 this builds "User Status 3.lib" with label "US3", reading
                            // bit 3 of 193539.
                            td.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.INPUT, name, "US" + i.ToString(), 193539, i, true));
                            td.ImageIndex = 4;
                            td.Save(tempdir.FullName + @"\" + name + ".lib");
                        }
             
        }

        private static void CreateType (DirectoryInfo parentdirectory)
        {
        }

      
        /// <summary>
        /// Writes the Operatori library tree. Unlike CreateFix, each entry here is a
        /// LibBlockDiagram with its Help set from the resource strings, and most blocks come from
        /// their class's CreateForLibrary factory rather than from a fixed address.
        /// </summary>
        private static void CreateCast (DirectoryInfo parentdirectory)
        {
            // parentdirectory must be non-null; the tree goes under "<parent>\Operatori", and
            // Create does nothing if the folder already exists.
            DirectoryInfo dir =   new DirectoryInfo(parentdirectory.FullName + @"\Operatori");
           dir.Create();

           DirectoryInfo  tempdir;

           tempdir = new DirectoryInfo(dir.FullName + @"\Split");
           tempdir.Create();

            // td is replaced by a new LibBlockDiagram for every entry, so each file carries one
            // block and its own help text.
            LibBlockDiagram td;
            CastBlock c;
            // p is typed as PromoterBlock, so whatever PromoBlock.CreateForLibrary and
            // MoveBlock.CreateForLibrary return must be assignable to that type.
            PromoterBlock p;


            string name;
            //Category For Cast Operators
            name = "Split Struttura";
            td = new LibBlockDiagram();
            // Help is set before the block is added and before Save, so the help text is part of
            // the saved file.
            td.Help = Resources.ResStrings.HELP_SPLITSTRUCTURE;
           SplitStructureBlock fb = SplitStructureBlock.CreateForLibrary();
           td.AddBlock(fb);
           // Image index 14 is shared by most operator entries; the Split Unsigned Short entry
           // uses 15 and Deviatore uses 36.
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            name = "Split Byte";
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_SPLITBYTE;
            SplitByteBlock b = SplitByteBlock.CreateForLibrary();
          td.AddBlock(b);
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            name = "Split Unsigned Short";
            td = new LibBlockDiagram();
            // This is the only entry built by hand: a CastBlock with the SPLIT function, the
            // PROMOTIONBLOCK shape and an explicit pin list.
            c = new CastBlock(CastBlock.CastFunctions.SPLIT);
            td.Help = Resources.ResStrings.HELP_SPLITSHORT;
            c.BlockShape = Drawable.BlockShapes.PROMOTIONBLOCK;
            c.Name = "Split?";           
            // A new ArrayList replaces whatever Pins the constructor set up, so the saved block
            // has exactly the three pins added next.
            c.Pins = new System.Collections.ArrayList();
            // X is the single WORD pin and passes false as its third argument, while L and H pass
            // true.
            c.Pins.Add(new Pin("X", Pin.Types.WORD, false,0,0));
            // L and H are BYTE pins that differ only in the fourth argument, 0 and 1, and share 2
            // as the fifth. The block therefore carries one WORD and two BYTEs.
            c.Pins.Add(new Pin("L", Pin.Types.BYTE, true, 0, 2));
            c.Pins.Add(new Pin("H",  Pin.Types.BYTE, true, 1, 2));
           td.AddBlock(c);
           td.ImageIndex = 15;
           // The name has spaces, so the file is saved as "Split Unsigned Short.lib" in the Split
           // folder.
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            //cast directory

              tempdir = new DirectoryInfo(dir.FullName + @"\Cambiamento di Tipo");
           // Each later group (Cambiamento di Tipo, Spostamenti, Costruttori) gets its own
           // subfolder of Operatori, created before its first Save.
           tempdir.Create();

            name = "Cambia Tipo";             
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_CHANGETYPE;
            // Cambia Tipo uses the block from PromoBlock's factory, stored through the
            // PromoterBlock-typed variable.
            p = PromoBlock.CreateForLibrary();
           td.AddBlock(p);
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

               tempdir = new DirectoryInfo(dir.FullName + @"\Spostamenti");
           tempdir.Create();

             name = "Sposta";   
             td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_MOVE;
                // p is reused here; the earlier block is already saved to its own file, so
                // reassigning it affects nothing written before.
                p = MoveBlock.CreateForLibrary();
           td.AddBlock(p);
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            name = "Deviatore";  
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_SWITCH;
                    AnalogSwitchBlock af = AnalogSwitchBlock.CreateForLibrary();
           td.AddBlock(af );
           // The switch entry is the only one in this method with image index 36.
           td.ImageIndex = 36;
           td.Save(tempdir.FullName + @"\" + name + ".lib");


          name = "Sposta Bit"; 
          td = new LibBlockDiagram();
          td.Help = Resources.ResStrings.HELP_MOVEBIT;
                  // MoveBitBlock, SampleAndHoldBlock and the constructor blocks all follow the
                  // same factory, help, add and save sequence with image index 14.
                  MoveBitBlock mb = MoveBitBlock.CreateForLibrary();
           td.AddBlock(mb );
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            name = "Sample Hold"; 
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_SH;
              SampleAndHoldBlock nb = SampleAndHoldBlock.CreateForLibrary();
           td.AddBlock(nb);
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

             //constructors
             
           tempdir = new DirectoryInfo(dir.FullName + @"\Costruttori");
           // The Costruttori folder holds the two structure and byte constructor blocks. None of
           // the Operatori folders gets a sort.txt.
           tempdir.Create();

            name = "Crea Struttura";  
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_CREATESTRUCTURE;
               CreateStructureBlock ob = CreateStructureBlock.CreateForLibrary();
           td.AddBlock(ob);
           td.ImageIndex = 14;
           td.Save(tempdir.FullName + @"\" + name + ".lib");

            name = "Crea Byte";  
            td = new LibBlockDiagram();
            td.Help = Resources.ResStrings.HELP_CREATEBYTE;
               CreateByteBlock pb = CreateByteBlock.CreateForLibrary();
           td.AddBlock(pb);
           td.ImageIndex = 14;
           // The last Save writes "Crea Byte.lib"; no sort.txt is written anywhere under
           // Operatori.
           td.Save(tempdir.FullName + @"\" + name + ".lib");
        }
    }
}
