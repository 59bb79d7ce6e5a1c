/*
 * Builds the editor's files on disk: two .resources files of images read from fixed folders, and a
 * folder tree of .lib diagrams with sort.txt files that set listing order. CreateImages and
 * CreatePLCImages each open a ResourceWriter, add one image per key and close it, and the
 * .resources content is produced at that close. CreateLibrary picks a root folder from
 * LibraryFolder or the documents path, creates it and its subfolders, passes each DirectoryInfo to
 * a builder method, and then writes the root sort.txt. CreateStandAloneFix fills an RTOS subtree,
 * saving one Diagram per entry that holds a single FixedAddressBlock as name.lib.
 */
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;

using RalroVio.Controls;

namespace PLCSketch
{
    public partial class Library
    {
        /// <summary>
        /// Packs the icon bitmaps into library.res.resources in the folder that
        /// App.GetExecutionPath returns. It does nothing when the source folder is absent, so it
        /// can run on a machine without the artwork and the existing resource file is left alone.
        /// </summary>
        public static void CreateImages()
        {
            // Only this folder's existence is checked. A missing or unreadable image file makes
            // Image.FromFile throw, and the exception leaves the method before Close is called.
            var path = "C:\\Grafica\\Icone PLC Sketch\\";
            if (Directory.Exists(path))
            {
                // The writer creates the target file at once. Its resource content is written only
                // when the writer is closed at the end of this block.
                var resourceWriter = new ResourceWriter(App.GetExecutionPath() + "\\library.res.resources");


                // The first argument is the key stored in the resource file, and the second is the
                // file it comes from. A key added twice to the same writer makes AddResource throw
                // ArgumentException, so a new entry needs a key not used in this method.
                resourceWriter.AddResource("IMG_ADD", Image.FromFile(path + "IMG_ADD.BMP"));
                resourceWriter.AddResource("IMG_SUB", Image.FromFile(path + "IMG_SUB.BMP"));
                resourceWriter.AddResource("IMG_MUL", Image.FromFile(path + "IMG_MUL.BMP"));
                resourceWriter.AddResource("IMG_DIV", Image.FromFile(path + "IMG_DIV.BMP"));
                resourceWriter.AddResource("IMG_OPL", Image.FromFile(path + "IMG_OPL.BMP"));
                resourceWriter.AddResource("IMG_AVG", Image.FromFile(path + "IMG_AVG.BMP"));
                resourceWriter.AddResource("IMG_MIN", Image.FromFile(path + "IMG_MIN.BMP"));
                resourceWriter.AddResource("IMG_MAX", Image.FromFile(path + "IMG_MAX.BMP"));
                resourceWriter.AddResource("IMG_PID", Image.FromFile(path + "IMG_PID.BMP"));
                resourceWriter.AddResource("IMG_PWM", Image.FromFile(path + "IMG_PWM.BMP"));
                resourceWriter.AddResource("IMG_ENT", Image.FromFile(path + "IMG_ENT.BMP"));
                resourceWriter.AddResource("IMG_MOVE", Image.FromFile(path + "IMG_MOVE.BMP"));
                resourceWriter.AddResource("IMG_CHANGE", Image.FromFile(path + "IMG_CHANGE.BMP"));
                resourceWriter.AddResource("IMG_ABS", Image.FromFile(path + "IMG_ABS.BMP"));
                resourceWriter.AddResource("IMG_INVERT", Image.FromFile(path + "IMG_INVERT.BMP"));
                resourceWriter.AddResource("IMG_PROMO", Image.FromFile(path + "IMG_PROMO.BMP"));
                resourceWriter.AddResource("IMG_SWITCHA", Image.FromFile(path + "IMG_SWITCHA.BMP"));
                resourceWriter.AddResource("IMG_SWITCHB", Image.FromFile(path + "IMG_SWITCHB.BMP"));
                resourceWriter.AddResource("IMG_MUX", Image.FromFile(path + "IMG_MUX.BMP"));
                resourceWriter.AddResource("IMG_DEMUX", Image.FromFile(path + "IMG_DEMUX.BMP"));
                resourceWriter.AddResource("IMG_CMP", Image.FromFile(path + "IMG_CMP.BMP"));
                resourceWriter.AddResource("IMG_AND", Image.FromFile(path + "IMG_AND.BMP"));
                resourceWriter.AddResource("IMG_OR", Image.FromFile(path + "IMG_OR.BMP"));
                resourceWriter.AddResource("IMG_XOR", Image.FromFile(path + "IMG_XOR.BMP"));
                resourceWriter.AddResource("IMG_NOT", Image.FromFile(path + "IMG_NOT.BMP"));

                // The timer images are added under their own keys. Their order here has no effect
                // on lookup by key.
                resourceWriter.AddResource("IMG_TIMER_01", Image.FromFile(path + "IMG_TIMER_01.BMP"));
                resourceWriter.AddResource("IMG_TIMER_02", Image.FromFile(path + "IMG_TIMER_02.BMP"));
                resourceWriter.AddResource("IMG_TIMER_03", Image.FromFile(path + "IMG_TIMER_03.BMP"));
                resourceWriter.AddResource("IMG_TIMER_CNT", Image.FromFile(path + "IMG_TIMER_CNT.BMP"));

                resourceWriter.AddResource("IMG_SH", Image.FromFile(path + "IMG_SH.BMP"));


                // The counter images follow, again added by key.
                resourceWriter.AddResource("IMG_COUNTER_DOWN", Image.FromFile(path + "IMG_COUNTER_DOWN.BMP"));
                resourceWriter.AddResource("IMG_COUNTER_UPDOWN", Image.FromFile(path + "IMG_COUNTER_UPDOWN.BMP"));
                resourceWriter.AddResource("IMG_COUNTER_UP", Image.FromFile(path + "IMG_COUNTER_UP.BMP"));

                resourceWriter.AddResource("IMG_PONOFFDAILY", Image.FromFile(path + "IMG_PONOFFDAILY.BMP"));
                resourceWriter.AddResource("IMG_PONOFF", Image.FromFile(path + "IMG_PONOFF.BMP"));
                resourceWriter.AddResource("IMG_COMPENSATOR", Image.FromFile(path + "IMG_COMPENSATOR.BMP"));
                resourceWriter.AddResource("IMG_MESSAGE", Image.FromFile(path + "IMG_MESSAGE.BMP"));
                // This key and the next are shorter than their file names (IMG_CREATESTRUCTURE.BMP
                // becomes IMG_CREATESTRUCT). Only the key is stored, so renaming a key changes
                // what must be looked up.
                resourceWriter.AddResource("IMG_CREATESTRUCT", Image.FromFile(path + "IMG_CREATESTRUCTURE.BMP"));
                resourceWriter.AddResource("IMG_SPLITSTRUCT", Image.FromFile(path + "IMG_SPLITSTRUCTURE.BMP"));
                resourceWriter.AddResource("IMG_CONV3P", Image.FromFile(path + "IMG_CONV3P.BMP"));
                resourceWriter.AddResource("IMG_RAMP", Image.FromFile(path + "IMG_RAMP.BMP"));
                resourceWriter.AddResource("IMG_INSERTER1", Image.FromFile(path + "IMG_INSERTER1.BMP"));
                resourceWriter.AddResource("IMG_INSERTER2", Image.FromFile(path + "IMG_INSERTER2.BMP"));

                resourceWriter.AddResource("IMG_DATALOGGER", Image.FromFile(path + "IMG_DATALOGGER.BMP"));
                resourceWriter.AddResource("IMG_PUMPS1", Image.FromFile(path + "IMG_PUMPS1.BMP"));
                resourceWriter.AddResource("IMG_PUMPS2", Image.FromFile(path + "IMG_PUMPS2.BMP"));
                resourceWriter.AddResource("IMG_RONOFF_G1", Image.FromFile(path + "IMG_RONOFF_G1.BMP"));
                resourceWriter.AddResource("IMG_RONOFF_G2", Image.FromFile(path + "IMG_RONOFF_G2.BMP"));
                resourceWriter.AddResource("IMG_RONOFF_G3", Image.FromFile(path + "IMG_RONOFF_G3.BMP"));
                resourceWriter.AddResource("IMG_RONOFF_G4", Image.FromFile(path + "IMG_RONOFF_G4.BMP"));
                resourceWriter.AddResource("IMG_SPECMESSAGE", Image.FromFile(path + "IMG_SPECMESSAGE.BMP"));
                resourceWriter.AddResource("IMG_SCREEN1", Image.FromFile(path + "IMG_SCREEN1.BMP"));
                resourceWriter.AddResource("IMG_SCREEN1CLOCK", Image.FromFile(path + "IMG_SCREEN1CLOCK.BMP"));
                resourceWriter.AddResource("IMG_SCREEN2", Image.FromFile(path + "IMG_SCREEN2.BMP"));
                resourceWriter.AddResource("IMG_MATHFUNC", Image.FromFile(path + "IMG_MATHFUNC.BMP"));
                resourceWriter.AddResource("IMG_MBMESSAGE", Image.FromFile(path + "IMG_MBMESSAGE.BMP"));

                resourceWriter.AddResource("IMG_SERMESSAGE", Image.FromFile(path + "IMG_SERMESSAGE.BMP"));
                resourceWriter.AddResource("IMG_SERSLAVE_IN", Image.FromFile(path + "IMG_SERSLAVE_IN.BMP"));
                resourceWriter.AddResource("IMG_SERMASTER_IN", Image.FromFile(path + "IMG_SERMASTER_IN.BMP"));
                resourceWriter.AddResource("IMG_SERSLAVE_OUT", Image.FromFile(path + "IMG_SERSLAVE_OUT.BMP"));
                resourceWriter.AddResource("IMG_SERMASTER_OUT", Image.FromFile(path + "IMG_SERMASTER_OUT.BMP"));


                resourceWriter.AddResource("IMG_PANEL", Image.FromFile(path + "IMG_PANEL.BMP"));

                // The last two images come from the PLC subfolder and are JPEG files. Reassigning
                // path here means any image added below this line is read from that subfolder.
                path = "C:\\Grafica\\Icone PLC Sketch\\PLC\\";
                // CreatePLCImages also adds an IMG_PLC_CPU01 key, taken from CPU01.BMP into a
                // different output file. The two entries do not collide because they go into
                // separate writers.
                resourceWriter.AddResource("IMG_PLC_CPU01", Image.FromFile(path + "CPU01.JPG"));
                resourceWriter.AddResource("IMG_PLC_IO01", Image.FromFile(path + "IO01.JPG"));
                // Close writes the collected resources to disk. Dispose afterwards only releases
                // the writer again.
                resourceWriter.Close();
                resourceWriter.Dispose();
            }
        }
        /// <summary>
        /// Packs the PLC device pictures into plceditor.res.resources under
        /// Application.StartupPath. Unlike CreateImages, it does not check that the source folder
        /// exists first.
        /// </summary>
        public static void CreatePLCImages()
        {
            // Any failure, such as a missing image, a duplicate key or an unwritable target, ends
            // up in the empty catch. Nothing is reported, and Close is skipped for that run.
            try
            {
                // Every image below is read from this single folder, in a mix of BMP, PNG and
                // lowercase-extension files.
                string path0 = "C:\\Grafica\\Icone PLC Sketch\\PLC\\";

                //plceditor.res.resources
                var resourceWriter = new ResourceWriter(Application.StartupPath + "\\plceditor.res.resources");

                // Keys carry the IMG_PLC_ prefix except IMG_MODBUS further down. For example,
                // CPU01.BMP is stored as IMG_PLC_CPU01.
                resourceWriter.AddResource("IMG_PLC_CPU01", Image.FromFile(path0 + "CPU01.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_1664", Image.FromFile(path0 + "CPU_1664.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_CE", Image.FromFile(path0 + "CPU_CE.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_BKCX8090", Image.FromFile(path0 + "CPU_BKCX8090.BMP"));
                resourceWriter.AddResource("IMG_PLC_IO44", Image.FromFile(path0 + "IO44.BMP"));
                resourceWriter.AddResource("IMG_PLC_IN8", Image.FromFile(path0 + "IN8.BMP"));
                resourceWriter.AddResource("IMG_PLC_IN8_C", Image.FromFile(path0 + "IN8_C.BMP"));
                resourceWriter.AddResource("IMG_PLC_IO44_C", Image.FromFile(path0 + "IO44_C.BMP"));
                resourceWriter.AddResource("IMG_PLC_ADDA_C", Image.FromFile(path0 + "ADDA_C.BMP"));
                resourceWriter.AddResource("IMG_PLC_OUT8", Image.FromFile(path0 + "OUT8.BMP"));
                resourceWriter.AddResource("IMG_PLC_ADC4", Image.FromFile(path0 + "ADC4.BMP"));
                resourceWriter.AddResource("IMG_PLC_DAC4", Image.FromFile(path0 + "DAC4.BMP"));
                resourceWriter.AddResource("IMG_PLC_DAC4_3P", Image.FromFile(path0 + "DAC4_3P.BMP"));
                resourceWriter.AddResource("IMG_PLC_IO22", Image.FromFile(path0 + "IO22.BMP"));
                resourceWriter.AddResource("IMG_PLC_RAA44", Image.FromFile(path0 + "RAA44.BMP"));
                resourceWriter.AddResource("IMG_PLC_RADC4", Image.FromFile(path0 + "RADC4.BMP"));
                resourceWriter.AddResource("IMG_PLC_RDAC4", Image.FromFile(path0 + "RDAC4.BMP"));
                resourceWriter.AddResource("IMG_PLC_DIN175", Image.FromFile(path0 + "DIN175.BMP"));
                resourceWriter.AddResource("IMG_PLC_BUS175", Image.FromFile(path0 + "BUS175.BMP"));
                resourceWriter.AddResource("IMG_PLC_A2O2", Image.FromFile(path0 + "A2O2.BMP"));

                // PNG files load through the same Image.FromFile call, because the decoder is
                // chosen from the file content, not from the key.
                resourceWriter.AddResource("IMG_PLC_PANELG", Image.FromFile(path0 + "PanelHMIG.PNG"));

                resourceWriter.AddResource("IMG_PLC_CPUSA", Image.FromFile(path0 + "CPUSA.BMP"));
                resourceWriter.AddResource("IMG_PLC_ACIO", Image.FromFile(path0 + "ACIO.BMP"));
                resourceWriter.AddResource("IMG_PLC_ACEX", Image.FromFile(path0 + "ACEX.BMP"));
                resourceWriter.AddResource("IMG_MODBUS", Image.FromFile(path0 + "MODBUS.BMP"));

                // Windows file names are not case-sensitive, so ".png" and ".bmp" here match files
                // whatever their case on disk.
                resourceWriter.AddResource("IMG_PLC_BECKBOARD", Image.FromFile(path0 + "BECKBOARD.png"));
                resourceWriter.AddResource("IMG_PLC_MBRTUDEVICE", Image.FromFile(path0 + "MODBUSRTU.png"));
                resourceWriter.AddResource("IMG_PLC_MBRTUDEVICEIO", Image.FromFile(path0 + "MODBUSRTUIO.png"));
                resourceWriter.AddResource("IMG_PLC_MODBUSSMT", Image.FromFile(path0 + "MODBUSSMT.png"));
                resourceWriter.AddResource("IMG_PLC_SMALLMB", Image.FromFile(path0 + "SMALL_MB.bmp"));
                resourceWriter.AddResource("IMG_PLC_SMALLMBIN8", Image.FromFile(path0 + "SMALL_MBIN8.bmp"));
                resourceWriter.AddResource("IMG_PLC_SMALLMBIN16", Image.FromFile(path0 + "SMALL_MBIN16.bmp"));
                resourceWriter.AddResource("IMG_PLC_SMALLMBIN24", Image.FromFile(path0 + "SMALL_MBIN24.bmp"));

                resourceWriter.AddResource("IMG_PLC_AA44", Image.FromFile(path0 + "AA44.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_IO44", Image.FromFile(path0 + "CPU_IO44.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_IN8", Image.FromFile(path0 + "CPU_IN8.BMP"));
                // This key ends in ADD while the file is CPU_ADDA.BMP. Code that reads the
                // resource must use the key as written here.
                resourceWriter.AddResource("IMG_PLC_CPU_ADD", Image.FromFile(path0 + "CPU_ADDA.BMP"));
                resourceWriter.AddResource("IMG_PLC_CPU_GEN", Image.FromFile(path0 + "CPU_GEN.BMP"));

                resourceWriter.AddResource("IMG_PLC_DA1000", Image.FromFile(path0 + "DA1000.PNG"));

                resourceWriter.AddResource("IMG_PLC_CPU_SOLO", Image.FromFile(path0 + "CPU_SOLO.BMP"));

                //  Solo SM

                resourceWriter.AddResource("IMG_PLC_CPU_SOLOSM", Image.FromFile(path0 + "CPU_SOLOSM.BMP"));

                // The three TWIST images are added in the order 05, 04, 06. Order does not affect
                // lookup by key.
                resourceWriter.AddResource("IMG_PLC_TWIST05", Image.FromFile(path0 + "TWIST05.BMP"));
                resourceWriter.AddResource("IMG_PLC_TWIST04", Image.FromFile(path0 + "TWIST04.BMP"));
                resourceWriter.AddResource("IMG_PLC_TWIST06", Image.FromFile(path0 + "TWIST06.BMP"));

                // As in CreateImages, the resource data is produced at Close.
                resourceWriter.Close();
                resourceWriter.Dispose();
            }
            catch
            { }
        }

        /// <summary>
        /// Builds the whole library folder tree. It creates the root "Libreria" folder, then passes
        /// it or its named subfolders to each builder method, and finally writes the root sort.txt.
        /// </summary>
        public static void CreateLibrary()
        {
            string path;
            // Only an exact empty string selects the documents path. A null LibraryFolder takes
            // the else branch, where null + "\\Libreria" gives "\\Libreria".
            if (LibraryFolder == "")
            {
                path = App.GetDocumentsPath() + "\\Libreria";
            }
            else
            {
                path = LibraryFolder + "\\Libreria";
            }
            var directory = new DirectoryInfo(path);
            // DirectoryInfo.Create also creates any missing parents and does nothing when the
            // folder already exists. That lets the method run again over an existing library.
            directory.Create();

            // The root folder must exist before these calls, because each one receives it as the
            // parent for its output.
            CreateFix(directory);
            CreateVariables(directory);
            CreateIOs(directory);

            CreateBoards(directory);

            CreateLogicGates(directory);

            CreateFlipFlops(directory);
            CreateMathematic(directory);
            CreateTimers(directory);

            CreateCast(directory);
            CreateDrums(directory);
            CreateHVAC(directory);
            CreateDataLogger(directory);

            // StandAlone, DDCWce and DDCCompact each get their own subfolder. Each is created just
            // before its builder is called.
            var directoryS = new DirectoryInfo(path + "\\StandAlone");
            directoryS.Create();
            CreateStandAlone(directoryS);

            var directoryDDCWce = new DirectoryInfo(path + "\\DDCWce");
            directoryDDCWce.Create();
            CreateLibraryDDCWce(directoryDDCWce);

            var directoryDDCCompact = new DirectoryInfo(path + "\\DDCCompact");
            directoryDDCCompact.Create();
            CreateLibraryDDCCompact(directoryDDCCompact);

            DirectoryInfo directoryUser;
            // This folder is created empty here. Its name matches the "Moduli Utente" line written
            // to sort.txt below.
            directoryUser = new DirectoryInfo(directory.FullName + "\\Moduli Utente");
            directoryUser.Create();


            // fileIndex starts as null so that the finally block can tell whether the StreamWriter
            // was ever opened.
            StreamWriter fileIndex = null;
            try
            {
                // The StreamWriter overwrites any existing sort.txt. Each line names a folder, and
                // some names carry a semicolon and a number after them, written exactly as shown.
                fileIndex = new StreamWriter(path + "\\sort.txt");
                fileIndex.WriteLine("IO;18");
                fileIndex.WriteLine("Variabili;19");
                fileIndex.WriteLine("Schede Espansione");
                fileIndex.WriteLine("RTOS");
                fileIndex.WriteLine("Porte Logiche");
                fileIndex.WriteLine("Flip Flop");
                fileIndex.WriteLine("Calcolo");
                fileIndex.WriteLine("Timer e Contatori");
                fileIndex.WriteLine("Manipolazione Tabelle");
                fileIndex.WriteLine("Operatori");
                fileIndex.WriteLine("HVAC");
                fileIndex.WriteLine("DataLoggers");
                // The last entry, like the first two, has a numeric suffix after the semicolon.
                // The other lines are bare names.
                fileIndex.WriteLine("Moduli Utente;45");
                fileIndex.Flush();
            }
            catch
            { }
            finally
            {
                // Closing in finally releases the file even when a write throws. The empty catch
                // then hides the error, so the method still returns normally.
                if (fileIndex != null) fileIndex.Close();
            }
        }

        /// <summary>
        /// Fills an RTOS folder under parentdirectory with Clock, Ports and Events subfolders. Each
        /// entry is a Diagram holding one FixedAddressBlock, saved as &lt;name&gt;.lib, and the
        /// Clock folder also gets a sort.txt.
        /// </summary>
        private static void CreateStandAloneFix(DirectoryInfo parentdirectory)
        {
            // Collects entry names in the order they are added, so that the Clock folder's
            // sort.txt lists them in that order.
            var filenames = new StringCollection();

            //  RTOS
            DirectoryInfo rtosDirectory;
            // RTOS is created under the given parent before its subfolders, although Create on a
            // subfolder would also create it.
            rtosDirectory = new DirectoryInfo(parentdirectory.FullName + "\\RTOS");
            rtosDirectory.Create();

            //  Clock
            DirectoryInfo directory;
            directory = new DirectoryInfo(rtosDirectory.FullName + "\\Clock");
            directory.Create();

            // A fresh Diagram is made for each entry, so each .lib file holds exactly one block.
            var diagram = new Diagram();
            var name = "Seconds";
            // The arguments are pin type, name, a display label and two numbers. The same name is
            // used both for the block and for the file name.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Seconds", 1480, 0));
            // In the code below, Int16 blocks use the Registro image index and Bool blocks use
            // RegistroBit. A new entry should follow the same pairing.
            diagram.ImageIndex = (int)BlockItemType.Registro;
            // The file name is the entry name plus ".lib", so names with spaces such as "Clock
            // 100ms" produce file names with spaces.
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Minutes";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Minutes", 1481, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Hours";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Hours", 1482, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Day";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Day", 1484, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Month";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Month", 1485, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Year";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "Year", 1486, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "DayW";
            // DayW uses the same first number as Seconds (1480), with 3 as the last argument
            // instead of 0.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "DayW", 1480, 3));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 100ms";
            // The six Clock entries from 100ms to 3200ms share 1331 and differ only in the last
            // argument, which runs from 0 to 5.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 100ms", 1331, 0));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 200ms";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 200ms", 1331, 1));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 400ms";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 400ms", 1331, 2));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 800ms";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 800ms", 1331, 3));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 1600ms";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 1600ms", 1331, 4));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 3200ms";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 3200ms", 1331, 5));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 2 min";
            // This Bool entry and "Clock 4 min" use 1481, the same number as the Int16 Minutes
            // entry, with last arguments 0 and 1.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 2min", 1481, 0));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit; ;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Clock 4 min";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "CLOCK 4min", 1481, 1));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Off2ndCycleRun";
            // The cycle entries share 1330, with last arguments 0 to 6. They are added in the
            // order 1, 2, 3, 0, 4, 5, 6, and that order is what sort.txt will show.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "Off2ndCycleRun", 1330, 1));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "On3thCycleRun";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "On3thCycleRun", 1330, 2));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "Off3thCycleRun";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "Off3thCycleRun", 1330, 3));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit; ;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "On2ndCycleRun";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "On2ndCycleRun", 1330, 0));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "OnN1ndCycleRun";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "OnN1ndCycleRun", 1330, 4));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "OffN1ndCycleRun";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "OffN1ndCycleRun", 1330, 5));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "SquareWave";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Bool, name, "SquareWave", 1330, 6));
            diagram.ImageIndex = (int)BlockItemType.RegistroBit;
            filenames.Add(name);
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            // Writes the Clock folder's sort.txt from filenames. As in CreateLibrary, write errors
            // are swallowed and the file is closed in finally.
            StreamWriter fileIndex = null;
            try
            {
                fileIndex = new StreamWriter(directory.FullName + "\\sort.txt");
                // The lines follow insertion order in filenames, not alphabetical order.
                foreach (string file_name in filenames)
                {
                    fileIndex.WriteLine(file_name);
                }
                fileIndex.Flush();
            }
            catch
            { }
            finally
            {
                if (fileIndex != null) fileIndex.Close();
            }

            //  Ports
            directory = new DirectoryInfo(rtosDirectory.FullName + "\\Ports");
            // Ports is created from rtosDirectory, not from the Clock folder, so it sits beside
            // Clock under RTOS.
            directory.Create();
            // The StandAlonePLC instance is used only to read its area address members for the
            // blocks below.
            var plc = new StandAlonePLC();

            diagram = new Diagram();
            name = "DO1_D8";
            // This call passes an extra false after the two numbers. DI1_D8 below uses the
            // five-argument form.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "DO1_8", plc.DOAREA_ADDRESS, 0, false));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "DO1_D8";
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "DO1_8", plc.DOAREA_ADDRESS, 0, false));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            diagram = new Diagram();
            name = "DI1_D8";
            // DI1_D8 takes its number from plc.DIAREA_ADDRESS with 0 as the last argument, and
            // uses the five-argument CreateLibrary form.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "DI1_8", plc.DIAREA_ADDRESS, 0));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            diagram.Save(directory.FullName + "\\" + name + ".lib");

            //  Events
            directory = new DirectoryInfo(rtosDirectory.FullName + "\\Events");
            // Events is a third sibling under RTOS. It is created before its diagram is saved into
            // it.
            directory.Create();
            filenames = new StringCollection();

            diagram = new Diagram();
            name = "EV1_8";
            // EV1_8 takes its number from plc.ALARMSAREA_ADDRESS and passes the same trailing
            // false as DO1_D8.
            diagram.AddBlock(FixedAddressBlock.CreateLibrary(Pin.Types.Int16, name, "EV1_8", plc.ALARMSAREA_ADDRESS, 0, false));
            diagram.ImageIndex = (int)BlockItemType.Registro;
            diagram.Save(directory.FullName + "\\" + name + ".lib");
        }
    }
}
