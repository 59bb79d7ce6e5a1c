/*
 * Writes a fixed set of sensor-conversion definitions to disk, one .sen file per definition.
 * CreateEUs first picks a target folder, which is a "Sensori" subfolder of LibraryFolder, or of
 * the documents path when LibraryFolder is empty, and makes sure that folder exists. It then
 * repeats one pattern for every entry: create a fresh EU, set its ID, Range, compatible ADC
 * channel type, the forward and inverse X and Y formula strings and its Name, add calibration
 * points through AddRange, set units, display formats and X limits, and finally call Save. Save
 * gets a path built from the folder, the Name and ".sen". The only state the entries share is the
 * folder path and the reused eu variable, so two entries with the same Name would target the same
 * file.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Design;
using System.Xml.Serialization;

namespace PLCSketch
{
    public partial class Library
    {
        /// <summary>
        /// Takes no arguments and returns nothing; its only inputs are the static LibraryFolder and
        /// App.GetDocumentsPath(). There is no try/catch, so an exception from directory creation
        /// or any Save leaves the method at once: files for entries before the failing one are
        /// already written, and later entries are not.
        /// </summary>
        public static void CreateEUs()
        {
            // Folder that receives every .sen file. Both branches below append the same "\Sensori"
            // subfolder, so the choice is only about the parent folder.
            string path;
            // Only the exact empty string selects the documents path. A null LibraryFolder fails
            // this test and reaches the else branch, where C# concatenates null as empty and
            // yields the bare "\Sensori".
            if (LibraryFolder == "")
            {
                // Falls back to App.GetDocumentsPath(), then joins the subfolder with a literal
                // backslash rather than Path.Combine, so the result uses Windows-style separators.
                path = App.GetDocumentsPath();
                path = path + "\\Sensori";
            }
            else
            {
                // Same subfolder name as the other branch, placed under the configured library
                // folder.
                path = LibraryFolder + "\\Sensori";
            }

            // DirectoryInfo resolves the path; nothing is created until the next call.
            DirectoryInfo dir = new DirectoryInfo(path);
            // Create makes the folder and any missing parent folders and does nothing if it
            // already exists, so running this method again does not fail here. It must run before
            // the first Save, which writes into this folder.
            dir.Create();

            // eu is reassigned to a brand-new EU at the start of every entry, so no property value
            // carries over from the previous entry.
            EU eu = new EU();
            // IDs are set by hand and form blocks: 0–7, 20–28, 40, 50, 60–62, 100–102, 200–201,
            // 301–323, 350–353 and 999900–999905, plus one later entry that also uses 0.
            eu.ID = 0;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            // Ties this definition to INPUT_010V channels; the X points, UnitX and X limits below
            // are in volts to match. In this method each channel type is always paired with the
            // same X formula: 6553.5 for INPUT_010V, 3145.68 for INPUT_420mA, 40.2227616 for
            // INPUT_R1600, 6.45267 for INPUT_R10000, 36.896205 for INPUT_R1700, 1.1308 for
            // INPUT_R55000, and plain Me for INPUT_0_65535 and INPUT_ALL.
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            // FormulaX holds an expression string over the token Me. This method only stores the
            // text and never evaluates it.
            eu.FormulaX = "Me/6553.5";
            // The inverse multiplies by the same constant that FormulaX divides by, so one undoes
            // the other: 65535 / 6553.5 = 10, and 10 * 6553.5 = 65535.
            eu.FormulaXInv = "Me*6553.5";
            // The Y pair works the same way with 100: 2550 / 100 = 25.5, and 25.5 * 100 = 2550.
            // All temperature entries in this method use this Y pair.
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            // Name is both the display text and the file name at the Save call, so it must avoid
            // the characters Windows forbids in file names, such as \ / : * ? " < > |. The degree
            // sign, % and @ used in these names are allowed.
            eu.Name = "Sonda di Temperatura 0-10V (0 100°C)";

            // The first array holds X values and the second holds the Y value at the same index.
            // Here the points pair 0 with 0 and 10 with 100, and the straight line through them
            // passes (5, 50). In every call in this method both arrays have the same length.
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 100 });

            // UnitX and UnitY are text labels for the two sides; they change none of the numbers
            // set here.
            eu.UnitX = "V";
            eu.UnitY = "°C";
            // Composite format strings for string.Format: "{0:0.00}" renders 3.14159 as "3.14",
            // and "{0:0.0}" renders 25.46 as "25.5".
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // The X limits sit 0.1 inside each end of the 0–10 calibration span.
            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            // The path is folder + backslash + Name + ".sen". This call ends the entry, so every
            // setting for it must be made above.
            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            // Same settings as the entry above, apart from ID, Name and the top Y value of the
            // calibration line.
            eu = new EU();
            eu.ID = 1;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (0 40°C)";

            // Points 0→0 and 10→40 give 4 per X unit, so X 5 sits at Y 20.
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 40 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            eu = new EU();
            eu.ID = 2;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (-20 40°C)";

            // Y starts below zero here. The line through 0→-20 and 10→40 rises 6 per X unit and
            // crosses Y 0 at X 10/3 ≈ 3.33.
            eu.AddRange(new double[] { 0, 10 }, new double[] { -20, 40 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // ID 4 follows ID 2; no entry in this method uses ID 3.
            eu.ID = 4;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (-100 100°C)";

            // Points 0→-100 and 10→100 give 20 per X unit, with Y 0 at X 5.
            eu.AddRange(new double[] { 0, 10 }, new double[] { -100, 100 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 5;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (0 50°C)";

            // Points 0→0 and 10→50 give 5 per X unit.
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 50 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 6;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (-35 75°C)";

            // Points 0→-35 and 10→75 give 11 per X unit, with Y 0 at X 35/11 ≈ 3.18.
            eu.AddRange(new double[] { 0, 10 }, new double[] { -35, 75 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 7;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-10V (0 80°C)";

            // Points 0→0 and 10→80 give 8 per X unit.
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 80 });

            eu.UnitX = "V";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // From here to ID 28 the entries use resistance channel types and multi-point tables
            // in ohms instead of a two-point voltage line.
            eu.ID = 20;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            // Round trip with this constant: 1000 / 40.2227616 ≈ 24.86, and 24.86 * 40.2227616 ≈
            // 1000.
            eu.FormulaX = "Me/40.2227616";
            eu.FormulaXInv = "Me*40.2227616";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Ni1000 DIN43760 (-20 100°C)";

            // Thirteen points, one every 10 from -20 to 100; X rises with Y, and X 1000 maps to Y
            // 0. Between two table points, for example 1055.52 at 10 and 1112.36 at 20, a
            // straight-line reading of their midpoint 1083.94 lands at 15.
            eu.AddRange(new double[] { 892.9644867, 945.8152805, 1000, 1055.51528, 1112.364487, 1170.557706, 1230.111726, 1291.05, 1353.402595, 1417.206128, 1482.503685, 1549.344732, 1617.785 }, new double[] { -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // The limits 895 and 1600 lie inside the table's end points 892.96 and 1617.79, so the
            // allowed range is slightly narrower than the table.
            eu.MinXValue = 895;
            eu.MaxXValue = 1600;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Same shape as ID 20, but with a different thirteen-point resistance table.
            eu.ID = 21;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            eu.FormulaX = "Me/40.2227616";
            eu.FormulaXInv = "Me*40.2227616";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Landis Siemens LG-LS Ni1000 (-20 100°C)";

            eu.AddRange(new double[] { 913.5,956.2,1000,1044.8,1090.7,1137.6,1185.7,1235,1285.4,1337.1,1390.1,1444.4,1500 }, new double[] { -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // Here the X limits equal the table's first and last X values exactly.
            eu.MinXValue = 913.5;
            eu.MaxXValue = 1500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 22;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            // Round trip with this constant: 6452.67 / 6.45267 = 1000, and 1000 * 6.45267 =
            // 6452.67.
            eu.FormulaX = "Me/6.45267";
            eu.FormulaXInv = "Me*6.45267";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Satchwell DRT DDT (-20 100°C)";

            // Twenty-one points where Y falls as X rises: 722 maps to 100 and 9066 maps to -20. X
            // is listed in ascending order, and Y steps by 10 from 100 to 60 and by 5 from 60 down
            // to -20.
            eu.AddRange(new double[] { 722, 921, 1193, 1563, 2056, 2358, 2702, 3089, 3517, 3986, 4492, 5024, 5573, 6125, 6666, 7182, 7660, 8092, 8471, 8795, 9066 }, new double[] { 100, 90, 80, 70, 60, 55, 50, 45, 40, 35, 30, 25, 20, 15, 10, 5, 0, -5, -10, -15, -20 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // The limits 750 and 9000 fall inside the table ends 722 and 9066.
            eu.MinXValue = 750;
            eu.MaxXValue = 9000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 23;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            // Round trip with this constant: 1700 / 36.896205 ≈ 46.08.
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Johnson Controls PTC (-20 100°C)";

            // Thirteen points, one every 10, from 727 at -20 to 1702 at 100.
            eu.AddRange(new double[] { 727, 789, 855, 924, 997, 1074, 1153, 1237, 1323, 1413, 1506, 1602, 1702 }, new double[] { -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // MaxXValue 1700 stops just short of the last table point, 1702.
            eu.MinXValue = 727;
            eu.MaxXValue = 1700;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Reuses ID 20's table on an INPUT_R1700 channel. Only the channel type, X constant,
            // Name and MaxXValue differ.
            eu.ID = 24;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Ni1000 DIN43760 (-20 100°C)";

            eu.AddRange(new double[] { 892.9644867, 945.8152805, 1000, 1055.51528, 1112.364487, 1170.557706, 1230.111726, 1291.05, 1353.402595, 1417.206128, 1482.503685, 1549.344732, 1617.785 }, new double[] { -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // MaxXValue 1617 lies just under the table's last X value, 1617.785.
            eu.MinXValue = 895;
            eu.MaxXValue = 1617;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Reuses ID 21's table and X limits on an INPUT_R1700 channel.
            eu.ID = 25;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Landis Siemens LG-LS Ni1000 (-20 100°C)";

            eu.AddRange(new double[] { 913.5, 956.2, 1000, 1044.8, 1090.7, 1137.6, 1185.7, 1235, 1285.4, 1337.1, 1390.1, 1444.4, 1500 }, new double[] { -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 913.5;
            eu.MaxXValue = 1500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 26;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Pt1000 (-30 180°C)";

            // Twenty-two points from -30 to 180 in steps of 10, with X 1000 at Y 0.
            eu.AddRange(new double[] { 882.2, 921.6, 960.9, 1000, 1039, 1077.9, 1116.7, 1155.4, 1194, 1232.4, 1270.7, 1308.9, 1347.1, 1385.1, 1422.9, 1460.7, 1498.3, 1535.8, 1573.3, 1610.5, 1647.7, 1684.8 }, new double[] { -30, -20, -10, 0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // These limits reach slightly past the table at both ends: 880 is below 882.2, and
            // 1685 is above 1684.8.
            eu.MinXValue = 880;
            eu.MaxXValue = 1685;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 27;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            // Round trip with this constant: 10000 / 1.1308 ≈ 8843.
            eu.FormulaX = "Me/1.1308";
            eu.FormulaXInv = "Me*1.1308";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura NTC10K Carel (-15 100°C)";

            // Eighteen points with Y falling as X rises, and X 10000 maps to Y 25. Y steps by 10
            // from 100 to 40 and by 5 from 40 to -15.
            eu.AddRange(new double[] { 970, 1260, 1660, 2220, 3020, 4160, 5820, 6940, 8310, 10000, 12090, 14680, 17960, 22050, 27280, 33890, 42250, 53390 }, new double[] { 100, 90, 80, 70, 60, 50, 40, 35, 30, 25, 20, 15, 10, 5, 0, -5, -10, -15 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            // "{0:0}" rounds to a whole number, so 12094.6 is shown as "12095"; X values this
            // large are shown without decimals.
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            // The limits 600 and 54000 lie outside the table's end points, 970 and 53390.
            eu.MinXValue = 600;
            eu.MaxXValue = 54000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 28;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            eu.FormulaX = "Me/1.1308";
            eu.FormulaXInv = "Me*1.1308";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 10K3A1 (-10 100°C)";

            // Seventeen points, again with Y falling. X 10000 maps to Y 25 as in ID 27, but the
            // other X values differ.
            eu.AddRange(new double[] { 678.6, 916, 1256, 1751, 2487, 3601, 5425, 6530, 8056, 10000, 12494, 15714, 19904, 25396, 32650, 42314, 55298 }, new double[] { 100, 90, 80, 70, 60, 50, 40, 35, 30, 25, 20, 15, 10, 5, 0, -5, -10 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 600;
            eu.MaxXValue = 56000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Humidity entry on a 0–10 V channel. The Range, UnitY and Name change, while the
            // formulas stay those of the voltage temperature entries.
            eu.ID = 40;
            eu.Range = EU.Ranges.RELATIVEUMIDITY_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Umidità 0-10V 0-100%";

            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 100 });

            eu.UnitX = "V";
            eu.UnitY = "%";
            // X is shown with one decimal here; the temperature entries use two.
            eu.FormatX = "{0:0.0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0.1;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 50;
            eu.Range = EU.Ranges.PRESSURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            eu.FormulaXInv = "Me*6553.5";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Pressione 0-10V 0-250Pa";

            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 250 });

            eu.UnitX = "V";
            eu.UnitY = "Pa";
            eu.FormatX = "{0:0.0}";
            eu.FormatY = "{0:0.0}";

            // The lower X limit is 0 here, not 0.1.
            eu.MinXValue = 0;
            eu.MaxXValue = 9.9;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            
            eu = new EU();
            // IDs 60–62 use INPUT_420mA channels, with X in mA and calibration lines that start at
            // 4 rather than 0.
            eu.ID = 60;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            // Round trip with this constant: 20 * 3145.68 = 62913.6, and 62913.6 / 3145.68 = 20.
            eu.FormulaX = "Me/3145.68";
            eu.FormulaXInv = "Me*3145.68";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 4-20mA (0 100°C)";

            // The line through 4→0 and 20→100 covers 100 over a span of 16, which is 6.25 per mA,
            // so 12 mA gives 50.
            eu.AddRange(new double[] { 4, 20 }, new double[] { 0, 100 });

            eu.UnitX = "mA";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // The limits sit 0.05 inside both ends of the 4–20 span.
            eu.MinXValue = 4.05;
            eu.MaxXValue = 19.95;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 61;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            eu.FormulaX = "Me/3145.68";
            eu.FormulaXInv = "Me*3145.68";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 4-20mA (-50 50°C)";

            // Points 4→-50 and 20→50 give 6.25 per mA, with Y 0 at 12 mA.
            eu.AddRange(new double[] { 4, 20 }, new double[] { -50, 50 });

            eu.UnitX = "mA";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 4.05;
            eu.MaxXValue = 19.95;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Humidity counterpart of ID 60, with the same points and unit %.
            eu.ID = 62;
            eu.Range = EU.Ranges.RELATIVEUMIDITY_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            eu.FormulaX = "Me/3145.68";
            eu.FormulaXInv = "Me*3145.68";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Umidità 4-20mA (0 100%)";

            eu.AddRange(new double[] { 4, 20 }, new double[] { 0, 100 });

            eu.UnitX = "mA";
            eu.UnitY = "%";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 4.05;
            eu.MaxXValue = 19.95;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // IDs 100–102 keep X in volts but differ in Y scale and Y formula.
            eu.ID = 100;
            eu.Range = EU.Ranges.VOLTAGE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            // This line holds two statements, the end of the X pair and the start of the Y pair.
            // The Y pair uses 1000: 5000 / 1000 = 5.
            eu.FormulaXInv = "Me*6553.5";            eu.FormulaY = "Me/1000";
            eu.FormulaYInv = "Me*1000";
            eu.Name = "Voltmetro 0-10V";
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 10 });

            eu.UnitX = "V";
            eu.UnitY = "V";
            eu.FormatX = "{0:0.000}";
            eu.FormatY = "{0:0.000}";

            // The limits match the calibration ends exactly, with no margin.
            eu.MinXValue = 0;
            eu.MaxXValue = 10;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 101;
            eu.Range = EU.Ranges.PERCENTUAL;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            // The Y pair uses 327.67: 32767 / 327.67 = 100, and 100 * 327.67 = 32767.
            eu.FormulaXInv = "Me*6553.5";            eu.FormulaY = "Me/327.67";
            eu.FormulaYInv = "Me*327.67";
            eu.Name = "Voltmetro 0-10V (0 100%)";
            eu.AddRange(new double[] { 0, 10 }, new double[] { 0, 100 });

            eu.UnitX = "V";
            eu.UnitY = "%";
            eu.FormatX = "{0:0.000}";
            eu.FormatY = "{0:0.00}";

            eu.MinXValue = 0;
            eu.MaxXValue = 10;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 102;
            eu.Range = EU.Ranges.NUMBER;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            eu.FormulaX = "Me/6553.5";
            // Both Y formulas are plain Me, so neither direction changes the value. Name is set on
            // the same line as FormulaYInv.
            eu.FormulaXInv = "Me*6553.5";            eu.FormulaY = "Me";
            eu.FormulaYInv = "Me";            eu.Name = "Voltmetro 0-10V (-32767 32767)";
            // Points 0→-32767 and 10→32767 give 6553.4 per volt, with Y 0 at 5 V.
            eu.AddRange(new double[] { 0, 10 }, new double[] { -32767, 32767 });

            eu.UnitX = "V";
            eu.UnitY = "";
            eu.FormatX = "{0:0.000}";
            // Y is shown as a whole number, matching the integer end points.
            eu.FormatY = "{0:0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 10;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // IDs 200–201 use resistance channels with identity tables: Y equals X at both ends,
            // so ohms are reported as ohms.
            eu.ID = 200;
            eu.Range = EU.Ranges.RESISTANCE_B;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            eu.FormulaX = "Me/40.2227616";
            // The Y pair here uses 10: 1600 / 10 = 160, and 160 * 10 = 1600.
            eu.FormulaXInv = "Me*40.2227616";            eu.FormulaY = "Me/10";
            eu.FormulaYInv = "Me*10";            eu.Name = "Ohmetro 0-1600 ohm";
            eu.AddRange(new double[] { 0, 1600 }, new double[] { 0, 1600 });

            eu.UnitX = "ohm";
            eu.UnitY = "ohm";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.00}";

            eu.MinXValue = 0;
            eu.MaxXValue = 1600;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 201;
            eu.Range = EU.Ranges.RESISTANCE_B;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            eu.FormulaX = "Me/6.45267";
            eu.FormulaXInv = "Me*6.45267";            eu.FormulaY = "Me/10";
            eu.FormulaYInv = "Me*10";            eu.Name = "Ohmetro 0-10000 ohm";
            // Points 0→0 and 10000→10000, with limits equal to the ends.
            eu.AddRange(new double[] { 0, 10000 }, new double[] { 0, 10000 });

            eu.UnitX = "ohm";
            eu.UnitY = "ohm";
            eu.FormatX = "{0:0.0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 10000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Entries from 301 to 323 have names ending in '@', and the '@' becomes part of the
            // .sen file name. This entry repeats ID 22's table, channel, formulas and limits; only
            // ID and Name differ.
            eu.ID = 301;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            eu.FormulaX = "Me/6.45267";
            eu.FormulaXInv = "Me*6.45267";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Satchwell DRT DDT (-20 100°C)@";

            eu.AddRange(new double[] { 722, 921, 1193, 1563, 2056, 2358, 2702, 3089, 3517, 3986, 4492, 5024, 5573, 6125, 6666, 7182, 7660, 8092, 8471, 8795, 9066 }, new double[] { 100, 90, 80, 70, 60, 55, 50, 45, 40, 35, 30, 25, 20, 15, 10, 5, 0, -5, -10, -15, -20 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 750;
            eu.MaxXValue = 9000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 302;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Johnson Controls PTC (-20 90°C)@";

            // Ten points taken from ID 23's table without the 40, 80 and 100 points, so the
            // stretch between 30 and 50 runs straight from 1074 to 1237.
            eu.AddRange(new double[] { 727, 789, 855, 924, 997, 1074, 1237, 1323, 1413, 1602 }, new double[] { -20, -10, 0, 10, 20, 30, 50, 60, 70, 90 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 727;
            // MaxXValue equals the new last point, 1602.
            eu.MaxXValue = 1602;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 303;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Ni1000 DIN43760 (-20 90°C)@";

            // Ten points from ID 24's table, with the 40, 80 and 100 points dropped.
            eu.AddRange(new double[] { 892.9644867, 945.8152805, 1000, 1055.51528, 1112.364487, 1170.557706, 1291.05, 1353.402595, 1417.206128, 1549.344732 }, new double[] { -20, -10, 0, 10, 20, 30, 50, 60, 70, 90 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 895;
            // 1540 sits below the last point, 1549.34.
            eu.MaxXValue = 1540;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 304;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Landis Siemens LG-LS Ni1000 (-20 90°C)@";

            // Ten points from ID 25's table, with the 40, 80 and 100 points dropped.
            eu.AddRange(new double[] { 913.5, 956.2, 1000, 1044.8, 1090.7, 1137.6, 1235, 1285.4, 1337.1, 1444.4 }, new double[] { -20, -10, 0, 10, 20, 30, 50, 60, 70, 90 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 913.5;
            eu.MaxXValue = 1440;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 305;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Pt1000 (-20 90°C)@";

            // Points between -20 and 90 taken from ID 26's table without 40 and 80. The last value
            // is written 1347 where ID 26 has 1347.1.
            eu.AddRange(new double[] { 921.6, 960.9, 1000, 1039, 1077.9, 1116.7, 1194, 1232.4, 1270.7, 1347 }, new double[] { -20, -10, 0, 10, 20, 30, 50, 60, 70, 90 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // 922 is just above the first point, 921.6, and 1347 equals the last point.
            eu.MinXValue = 922;
            eu.MaxXValue = 1347;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 306;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            eu.FormulaX = "Me/1.1308";
            eu.FormulaXInv = "Me*1.1308";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura NTC10K Carel (-10 90°C)@";

            // Ten points from ID 27's table; Y still falls as X rises, and 10000 still maps to 25.
            eu.AddRange(new double[] { 1260, 2220, 4160, 5820, 8310, 10000, 12090, 17960, 27280, 42250 }, new double[] { 90, 70, 50, 40, 30, 25, 20, 10, 0, -10 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            // The limits are kept from ID 27 and reach well past this shorter table's end points,
            // 1260 and 42250.
            eu.MinXValue = 600;
            eu.MaxXValue = 54000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 307;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            eu.FormulaX = "Me/1.1308";
            eu.FormulaXInv = "Me*1.1308";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 10K3A1 (-10 90°C)@";

            // Ten points from ID 28's table, from 916 at 90 to 55298 at -10.
            eu.AddRange(new double[] { 916, 1751, 3601, 5425, 8056, 10000, 12494, 19904, 32650, 55298 }, new double[] { 90, 70, 50, 40, 30, 25, 20, 10, 0, -10 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 600;
            // MaxXValue 56000 is above the last point, 55298.
            eu.MaxXValue = 56000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            eu = new EU();
            eu.ID = 320;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            eu.FormulaX = "Me/6.45267";
            eu.FormulaXInv = "Me*6.45267";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Satchwell DRT DDT (-10 90°C)@";

            // Ten points from ID 22's table between 90 and -10; 5024 still maps to 25.
            eu.AddRange(new double[] { 921, 1563, 2056, 3517, 4492, 5024, 5573, 6666, 7660, 8471 }, new double[] { 90, 70, 60, 40, 30, 25, 20, 10, 0, -10 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 750;
            eu.MaxXValue = 9000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            eu = new EU();
            // Same table, channel, formulas and limits as IDs 22 and 301, under another Name.
            eu.ID = 321;         
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            eu.FormulaX = "Me/6.45267";
            eu.FormulaXInv = "Me*6.45267";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura NTC 10K (-20 100°C)@";

            eu.AddRange(new double[] { 722, 921, 1193, 1563, 2056, 2358, 2702, 3089, 3517, 3986, 4492, 5024, 5573, 6125, 6666, 7182, 7660, 8092, 8471, 8795, 9066 }, new double[] { 100, 90, 80, 70, 60, 55, 50, 45, 40, 35, 30, 25, 20, 15, 10, 5, 0, -5, -10, -15, -20 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 750;
            eu.MaxXValue = 9000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            eu = new EU();
            eu.ID = 322;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Ni1000 DIN43760 (-10 50°C)@";

            // Six points from ID 20's table, from -10 to 50, with 40 left out.
            eu.AddRange(new double[] { 945.8152805, 1000, 1055.51528, 1112.364487, 1170.557706, 1291.05 }, new double[] { -10, 0, 10, 20, 30, 50 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            // The limits 930 and 1350 extend beyond the six-point table's ends, 945.82 and
            // 1291.05.
            eu.MinXValue = 930;
            eu.MaxXValue = 1350;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 323;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            eu.FormulaX = "Me/36.896205";
            eu.FormulaXInv = "Me*36.896205";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura Landis Siemens LG-LS Ni1000 (-10 50°C)@";

            // Six points from ID 21's table, from -10 to 50, with 40 left out.
            eu.AddRange(new double[] { 956.2, 1000, 1044.8, 1090.7, 1137.6, 1235}, new double[] { -10, 0, 10, 20, 30, 50 });

            eu.UnitX = "ohm";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0.00}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 950;
            eu.MaxXValue = 1300;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");


            eu = new EU();
            // Uses ID 0, a value the first entry also uses. The two files still differ because
            // their Names differ.
            eu.ID = 0;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            // INPUT_0_65535 entries take raw counts as X, so both X formulas are the plain Me and
            // UnitX is empty.
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_0_65535;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-65535 (0 100°C)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { 0, 100 });

            eu.UnitX = "";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            // The limits keep 100 counts clear of the bottom and 35 of the top.
            eu.MinXValue = 100;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 350;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_0_65535;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-65535 (0 40°C)";

            // 65535 counts span 40, so 16383.75 counts give 10.
            eu.AddRange(new double[] { 0, 65535 }, new double[] { 0, 40 });

            eu.UnitX = "";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 100;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 351;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_0_65535;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Temperatura 0-65535 (-20 40°C)";

            // Points 0→-20 and 65535→40 put Y 0 at one third of the span, which is 21845 counts.
            eu.AddRange(new double[] { 0, 65535 }, new double[] { -20, 40 });

            eu.UnitX = "";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 100;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 352;
            eu.Range = EU.Ranges.RELATIVEUMIDITY_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_0_65535;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Umidità 0-65535 (0 100%)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { 0, 100 });

            eu.UnitX = "";
            eu.UnitY = "%";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 100;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Range is PRESSURE_A and UnitY is Pa, while the calibration points 0→0 and 65535→100
            // are the same as ID 352's.
            eu.ID = 353;
            eu.Range = EU.Ranges.PRESSURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_0_65535;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Sonda di Umidità 0-65535 (0 250Pa)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { 0, 100 });

            eu.UnitX = "";
            eu.UnitY = "Pa";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            // The lower limit is 0 here; IDs 350–352 use 100.
            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Entries from 999900 use INPUT_ALL, raw X with plain Me X formulas, and a 0–65535 X
            // span.
            eu.ID = 999900;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Valore di Temperatura Modbus x 10 (°C)";

            // Points 0→-20 and 65535→100 give 120 over 65535 counts, so Y 0 falls at 65535/6 ≈
            // 10922.5 counts.
            eu.AddRange(new double[] { 0, 65535 }, new double[] { -20, 100 });

            eu.UnitX = "";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Same settings as ID 999900 apart from ID and Name.
            eu.ID = 999901;
            eu.Range = EU.Ranges.TEMPERATURE_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Valore di Temperatura Modbus (°C)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { -20, 100 });

            eu.UnitX = "";
            eu.UnitY = "°C";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Range is PRESSURE_B, and the Y pair uses 10 instead of 100.
            eu.ID = 999902;
            eu.Range = EU.Ranges.PRESSURE_B;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/10";
            eu.FormulaYInv = "Me*10";
            eu.Name = "Valore di Pressione Modbus (Pa)";

            // Points 0→-2500 and 65535→2500 put Y 0 at the midpoint, 32767.5 counts.
            eu.AddRange(new double[] { 0, 65535 }, new double[] { -2500, 2500 });

            eu.UnitX = "";
            eu.UnitY = "Pa";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 999903;
            eu.Range = EU.Ranges.RELATIVEUMIDITY_A;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/100";
            eu.FormulaYInv = "Me*100";
            eu.Name = "Valore di Umidità Modbus x 10 (%)";

            // The top Y value is 10000 here, not 100.
            eu.AddRange(new double[] { 0, 65535 }, new double[] { 0, 10000 });

            eu.UnitX = "";
            eu.UnitY = "%";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0.0}";

            eu.MinXValue = 0;
            // MaxXValue is 10000 here, while the other INPUT_ALL entries use 65500.
            eu.MaxXValue = 10000;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            // Same settings as ID 999902 apart from ID and Name.
            eu.ID = 999904;
            eu.Range = EU.Ranges.PRESSURE_B;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            eu.FormulaY = "Me/10";
            eu.FormulaYInv = "Me*10";
            eu.Name = "Valore di Pressione Modbus x10 (Pa)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { -2500, 2500 });

            eu.UnitX = "";
            eu.UnitY = "Pa";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");

            eu = new EU();
            eu.ID = 999905;
            eu.Range = EU.Ranges.PRESSURE_B;
            eu.CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            eu.FormulaX = "Me";
            eu.FormulaXInv = "Me";
            // Both Y formulas are plain Me, unlike the Me/10 pair of the two pressure entries
            // before it.
            eu.FormulaY = "Me";
            eu.FormulaYInv = "Me";
            eu.Name = "Valore di Pressione Modbus Thermokon (Pa)";

            eu.AddRange(new double[] { 0, 65535 }, new double[] { -2500, 2500 });

            eu.UnitX = "";
            eu.UnitY = "Pa";
            eu.FormatX = "{0:0}";
            eu.FormatY = "{0:0}";

            eu.MinXValue = 0;
            eu.MaxXValue = 65500;

            // Last Save. Once it returns, every entry above has been written to the folder chosen
            // at the start.
            eu.Save(dir.FullName + "\\" + eu.Name + ".sen");
        }
    }
}
