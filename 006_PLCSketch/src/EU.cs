/*
 * Holds a calibration curve as a list of EUPoint vertices and packs it into integer lookup tables
 * in three byte layouts. Static switch lookups give per-channel-type X defaults and per-Ranges Y
 * defaults, including scale formulas in the variable Me that LorleLor.Math.DoubleParser evaluates.
 * GetTable is the shared core: it converts each segment through FormulaXInv and FormulaYInv into a
 * binary start, slope and intercept. Each GetBinTable variant packs those records between its own
 * header and trailer. GetTable, the writers and InverseValue read Points in list order, so
 * consecutive entries form the segments. Load and Save round-trip an EU through BinarySerializer.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using SelriVo.IO;
using LorleLor.Serialization;
using System.Windows.Forms;

namespace PLCSketch
{
    /// <summary>
    /// An EU instance is a curve plus the formulas and limits needed to pack it. Inside this class
    /// Range only feeds GetRangeDescription(). The formula, unit, format and limit fields are
    /// independent values that the static lookups below can fill in.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class EU
    {
        /// <summary>
        /// Defaults give a 0..10 X span, two-decimal formats and TEMPERATURE_A. All four formula
        /// strings start empty. GetTable, GetMaxBinValue and GetMinBinValue evaluate FormulaXInv
        /// and FormulaYInv, so those need real formulas, such as those from GetXInvFormula and
        /// GetYInvFormula, before these methods give usable numbers.
        /// </summary>
        public EU()
        {
            Name = "EU";
            Remark = "";
            MinXValue = 0;
            MaxXValue = 10d;
            CustomProjectEU=false;
            ID=0;
            FormulaX = "";
            FormulaXInv = "";
            CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_ALL;
            UnitX = "";
            UnitY = "";
            FormatX = "{0:0.00}";
            FormatY = "{0:0.00}";
            FormulaY="";
            FormulaYInv="";
            Range = Ranges.TEMPERATURE_A;
            // Points starts empty. In that state the min/max scans return their starting
            // sentinels, and GetTable fails when it indexes the last point, so a curve needs
            // entries before it is packed.
            Points = new ArrayList();
        }

        /// <summary>
        /// Forwards this instance's Range to the static overload, so the text follows whatever
        /// range is currently set.
        /// </summary>
        public string GetRangeDescription()
        {
            return GetRangeDescription(Range);
        }

        
        /// <summary>
        /// Each member selects a Y scaling: GetYFormula divides the stored signed value by the
        /// factor given in the member's comment, and GetYInvFormula multiplies it back. VPERCENTUAL
        /// and VNUMBER have cases only in GetRangeDescription, so the other Y lookups give them
        /// their default results.
        /// </summary>
        public enum Ranges
        {
            //Selezione dei valori per la scala di Y
            TEMPERATURE_A=0,    // -327.x -> +327.y *100 °C     dX =0.001
            TEMPERATURE_B=1,    // -3276 -> +3276 *10   °C      dX = 0.0001
            RELATIVEUMIDITY_A=10,// 0 -> +100           * 100 %     dX = 0.001
            PRESSURE_A= 20,    // -327.x -> +327.y *100 Pa      dX =0.001
            PRESSURE_B = 21,    // -3276 -> +3276 *10   Pa      dX = 0.0001
            PRESSURE_C = 22,    // -32.76 -> 32.767 *1000  Bar   dX = ""
            VOLTAGE_A=40,       // -32 -> +32 *1000 V       dX = 0.001
            VOLTAGE_B=41,       // -3276 -> +3276 *10 V     dX = 0.0001
            CURRENT_A=50,       // -32 -> +32 *1000 mA      dX = 0.001
            CURRENT_B=51,       // -3276 -> +3276 *10 mA    dX = 0.0001
            RESISTANCE_A=60,    // 0 -> +327.y *100 Ohm      dX = 0.001
            RESISTANCE_B=61,    // 0 -> +3276 *10 Ohm       dX = 0.0001
            RESISTANCE_C=62,    // 0 -> +32767 * 1 Ohm      dX = ""
            ENTHALPY= 70,        // -327.66 + k*0.01    k  0 -> 65533 kJ/kg --> dX=-327.66 0.01 327.66; dY = 0 1 65533 kJ/kg -> y = kx/100 x=k*0.01
            DISTANCE_CM= 71,
            PERCENTUAL = 10000, // 0 -> +100        * 100 % (Percentuale 0-100) dX = 0.001
            NUMBER = 10001,      // -32768 -> + 32767 *1     dX = ""
            VNUMBER = 10002,      // -32768 -> + 32767 *10    dX = ""
            VPERCENTUAL = 10003,      // 0 -> 1.000 *1000
        }

        /// <summary>
        /// Returns a composite format string for string.Format; for example "{0:0.0}" renders
        /// 1234.56 as "1234.6". INPUT_R10000 and INPUT_R55000 get one decimal and INPUT_0_65535
        /// none. Every other value, unlisted ones included, gets two.
        /// </summary>
        public static string GetXFormat(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return "{0:0.00}";
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return "{0:0.00}";
                case ADCSetting.ADCChannelType.INPUT_R1600: //UNIGO2 INTERNO 
                    return "{0:0.00}";
                case ADCSetting.ADCChannelType.INPUT_R1700:     //NTC DC-DS-H-A e MF5212 UNIGO1
                    return "{0:0.00}";
                case ADCSetting.ADCChannelType.INPUT_R10000:    //PT1000
                    return "{0:0.0}";
                case ADCSetting.ADCChannelType.INPUT_R55000:   //NTC Commerciale e SMD
                    return "{0:0.0}";
                case ADCSetting.ADCChannelType.INPUT_R100:  //PT100 e NI1000
                    return "{0:0.00}";
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return "{0:0}";
                default:
                    return "{0:0.00}";
            }
        }

        /// <summary>
        /// Every case, the default included, returns 0, so the X axis starts at zero whatever the
        /// channel type.
        /// </summary>
        public static double GetXMinValue(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_R1600:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_R1700:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_R10000:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_R55000:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_R100:
                    return 0;
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return 0;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Upper X bound in the channel's unit. For INPUT_010V it agrees with GetXFormula at full
        /// scale, since 65535 / 6553.5 = 10. Unlisted types return 0, which together with
        /// GetXMinValue gives an empty 0..0 span.
        /// </summary>
        public static double GetXMaxValue(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return 10;
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return 20;
                case ADCSetting.ADCChannelType.INPUT_R1600:
                    return 1600;
                case ADCSetting.ADCChannelType.INPUT_R1700:
                    return 1700;
                case ADCSetting.ADCChannelType.INPUT_R10000:
                    return 10000;
                case ADCSetting.ADCChannelType.INPUT_R55000:
                    return 56000;
                case ADCSetting.ADCChannelType.INPUT_R100:
                    return 200;
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return 65535;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Unit label to pair with GetXMaxValue. INPUT_0_65535 and unlisted types return no unit.
        /// </summary>
        public static string GetXUM(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return "V";
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return "mA";
                case ADCSetting.ADCChannelType.INPUT_R1600:
                    return "Ohm";
                case ADCSetting.ADCChannelType.INPUT_R1700:
                    return "Ohm";
                case ADCSetting.ADCChannelType.INPUT_R10000:
                    return "Ohm";
                case ADCSetting.ADCChannelType.INPUT_R55000:
                    return "Ohm";
                case ADCSetting.ADCChannelType.INPUT_R100:
                    return "Ohm";
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return "";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Formula text that turns a raw converter count bound to Me into X units by a single
        /// division; for INPUT_010V a count of 32767.5 gives 32767.5 / 6553.5 = 5 V. INPUT_0_65535
        /// passes the count through unchanged, and unlisted types get no formula.
        /// </summary>
        public static string GetXFormula(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return "Me/6553.5";
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return "Me/3145.68";
                case ADCSetting.ADCChannelType.INPUT_R1600:
                    return "Me/40.2227616";
                case ADCSetting.ADCChannelType.INPUT_R1700:
                    return "Me/36.896205";
                case ADCSetting.ADCChannelType.INPUT_R10000:
                    return "Me/6.45267";
                case ADCSetting.ADCChannelType.INPUT_R55000:
                    return "Me/1.1308";
                case ADCSetting.ADCChannelType.INPUT_R100:
                    return "Me/38.862713";
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return "Me";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Inverse of GetXFormula for each listed type, multiplying by the same constant, so
        /// evaluating one after the other returns the starting value. For INPUT_010V, 5 V becomes 5
        /// * 6553.5 = 32767.5.
        /// </summary>
        public static string GetXInvFormula(ADCSetting.ADCChannelType hwtype)
        {
            switch (hwtype)
            {
                case ADCSetting.ADCChannelType.INPUT_010V:
                    return "Me*6553.5";
                case ADCSetting.ADCChannelType.INPUT_420mA:
                    return "Me*3145.68";
                case ADCSetting.ADCChannelType.INPUT_R1600:
                    return "Me*40.2227616";
                case ADCSetting.ADCChannelType.INPUT_R1700:
                    return "Me*36.896205";
                case ADCSetting.ADCChannelType.INPUT_R10000:
                    return "Me*6.45267";
                case ADCSetting.ADCChannelType.INPUT_R55000:
                    return "Me*1.1308";
                case ADCSetting.ADCChannelType.INPUT_R100:
                    return "Me*38.862713";
                case ADCSetting.ADCChannelType.INPUT_0_65535:
                    return "Me";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Unit label for the Y axis. PERCENTUAL, NUMBER and any range without a case return no
        /// unit.
        /// </summary>
        public static string GetYUM(Ranges range)
        {
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return "°C";
                case Ranges.TEMPERATURE_B:
                    return "°C";
                case Ranges.RELATIVEUMIDITY_A:
                    return "%";
                case Ranges.PRESSURE_A:
                    return "Pa";
                case Ranges.PRESSURE_B:
                    return "Pa";
                case Ranges.PRESSURE_C:
                    return "Bar";
                case Ranges.VOLTAGE_A:
                    return "V";
                case Ranges.VOLTAGE_B:
                    return "V";
                case Ranges.CURRENT_A:
                    return "mA";
                case Ranges.CURRENT_B:
                    return "mA";
                case Ranges.ENTHALPY:
                    return "kJ/kg";
                case Ranges.DISTANCE_CM:
                    return "cm";
                case Ranges.RESISTANCE_A:
                    return "Ohm";
                case Ranges.RESISTANCE_B:
                    return "Ohm";
                case Ranges.RESISTANCE_C:
                    return "Ohm";
                case Ranges.PERCENTUAL:
                    return "";
                case Ranges.NUMBER:
                    return "";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Scales the stored integer down to Y units; for TEMPERATURE_A a stored 2512 evaluates to
        /// 2512 / 100 = 25.12 °C. RESISTANCE_C and NUMBER use the value as is. VNUMBER, VPERCENTUAL
        /// and out-of-enum values get no formula.
        /// </summary>
        public static string GetYFormula(Ranges range)
        {
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return "Me/100";
                case Ranges.TEMPERATURE_B:
                    return "Me/10";
                case Ranges.RELATIVEUMIDITY_A:
                    return "Me/100";
                case Ranges.PRESSURE_A:
                    return "Me/100";
                case Ranges.PRESSURE_B:
                    return "Me/10";
                case Ranges.PRESSURE_C:
                    return "Me/1000";
                case Ranges.VOLTAGE_A:
                    return "Me/1000";
                case Ranges.VOLTAGE_B:
                    return "Me/10";
                case Ranges.CURRENT_A:
                    return "Me/1000";
                case Ranges.CURRENT_B:
                    return "Me/10";
                case Ranges.RESISTANCE_A:
                    return "Me/100";
                case Ranges.RESISTANCE_B:
                    return "Me/10";
                case Ranges.RESISTANCE_C:
                    return "Me";
                case Ranges.ENTHALPY:
                    return "Me/100";
                case Ranges.DISTANCE_CM:
                    return "Me/100";
                case Ranges.PERCENTUAL:
                    return "Me/100";
                case Ranges.NUMBER:
                    return "Me";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Inverse of GetYFormula with the same factor per case. FormulaYInv in this form is what
        /// GetTable and the bin value methods evaluate; under TEMPERATURE_A, 25.12 °C becomes 25.12
        /// * 100 = 2512.
        /// </summary>
        public static string GetYInvFormula(Ranges range)
        {
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return "Me*100";
                case Ranges.TEMPERATURE_B:
                    return "Me*10";
                case Ranges.RELATIVEUMIDITY_A:
                    return "Me*100";
                case Ranges.PRESSURE_A:
                    return "Me*100";
                case Ranges.PRESSURE_B:
                    return "Me*10";
                case Ranges.PRESSURE_C:
                    return "Me*1000";
                case Ranges.VOLTAGE_A:
                    return "Me*1000";
                case Ranges.VOLTAGE_B:
                    return "Me*10";
                case Ranges.CURRENT_A:
                    return "Me*1000";
                case Ranges.CURRENT_B:
                    return "Me*10";
                case Ranges.RESISTANCE_A:
                    return "Me*100";
                case Ranges.RESISTANCE_B:
                    return "Me*10";
                case Ranges.RESISTANCE_C:
                    return "Me";
                case Ranges.ENTHALPY:
                    return "Me*100";
                case Ranges.DISTANCE_CM:
                    return "Me*100";
                case Ranges.PERCENTUAL:
                    return "Me*100";
                case Ranges.NUMBER:
                    return "Me";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Looks up a localized label through App.Resources using a fixed key per range. Every
        /// Ranges member has a case, so the empty default is reached only by numeric values outside
        /// the enum.
        /// </summary>
        public static string GetRangeDescription(Ranges range)
        {
            switch(range)
            {
                case Ranges.TEMPERATURE_A:
                    return App.Resources.GetString("STRING_RANGE_TEMPERATURE_A");
                case Ranges.TEMPERATURE_B:
                    return App.Resources.GetString("STRING_RANGE_TEMPERATURE_B");
                case Ranges.PRESSURE_A:
                    return App.Resources.GetString("STRING_RANGE_PRESSURE_A");
                case Ranges.PRESSURE_B:
                    return App.Resources.GetString("STRING_RANGE_PRESSURE_B");
                case Ranges.PRESSURE_C:
                    return App.Resources.GetString("STRING_RANGE_PRESSURE_C");
                case Ranges.RELATIVEUMIDITY_A:
                    return App.Resources.GetString("STRING_RANGE_RELATIVEUMIDITY_A");
                case Ranges.VOLTAGE_A:
                    return App.Resources.GetString("STRING_RANGE_VOLTAGE_A");
                case Ranges.VOLTAGE_B:
                    return App.Resources.GetString("STRING_RANGE_VOLTAGE_B");
                case Ranges.CURRENT_A:
                    return App.Resources.GetString("STRING_RANGE_CURRENT_A");
                case Ranges.CURRENT_B:
                    return App.Resources.GetString("STRING_RANGE_CURRENT_B");
                case Ranges.RESISTANCE_A:
                    return App.Resources.GetString("STRING_RANGE_RESISTANCE_A");
                case Ranges.RESISTANCE_B:
                    return App.Resources.GetString("STRING_RANGE_RESISTANCE_B");
                case Ranges.RESISTANCE_C:
                    return App.Resources.GetString("STRING_RANGE_RESISTANCE_C");
                case Ranges.ENTHALPY:
                    return App.Resources.GetString("STRING_RANGE_ENTHALPY");
                case Ranges.DISTANCE_CM:
                    return App.Resources.GetString("STRING_RANGE_DISTANCECM");
                case Ranges.PERCENTUAL:
                    return App.Resources.GetString("STRING_RANGE_PERCENTUAL");
                case Ranges.NUMBER:
                    return App.Resources.GetString("STRING_RANGE_NUMBER");
                case Ranges.VPERCENTUAL:
                    return App.Resources.GetString("STRING_RANGE_VPERCENTUAL");
                case Ranges.VNUMBER:
                    return App.Resources.GetString("STRING_RANGE_VNUMBER");
                default:
                    return "";
            }
        }

        /// <summary>
        /// Selezione valore minimo corrispondente al formato dell'asse Y della curva.
        /// </summary>
        /// <param name="range"></param>
        /// <returns></returns>
        public static double GetYMinValue(Ranges range)
        {
            // The bounds are the signed 16-bit stored range expressed in Y units. TEMPERATURE_A's
            // -327 times its factor 100 is -32700, and PRESSURE_C's -32.76 times 1000 is -32760,
            // both within short's -32768. Ranges without a case, VNUMBER and VPERCENTUAL among
            // them, fall back to -32767.
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return -327;
                case Ranges.TEMPERATURE_B:
                    return -3276;
                case Ranges.RELATIVEUMIDITY_A:
                    return 0;
                case Ranges.PRESSURE_A:
                    return -327;
                case Ranges.PRESSURE_B:
                    return -3276;
                case Ranges.PRESSURE_C:
                    return -32.76;
                case Ranges.VOLTAGE_A:
                    return -32;
                case Ranges.VOLTAGE_B:
                    return -3276;
                case Ranges.CURRENT_A:
                    return -32;
                case Ranges.CURRENT_B:
                    return -3276;
                case Ranges.RESISTANCE_A:
                    return 0;
                case Ranges.RESISTANCE_B:
                    return 0;
                case Ranges.RESISTANCE_C:
                    return 0;
                case Ranges.ENTHALPY:
                    return -327;
                case Ranges.DISTANCE_CM:
                    return -327;
                case Ranges.PERCENTUAL:
                    return 0;
                case Ranges.NUMBER:
                    return -32767;
                default:
                    return -32767;
            }
        }



        /// <summary>
        /// Selezione valore massimo corrispondente al formato dell'asse Y della curva.
        /// </summary>
        /// <param name="range"></param>
        /// <returns></returns>
        public static double GetYMaxValue(Ranges range)
        {
            // Mirror of GetYMinValue. RESISTANCE_C reaches 32767 because its factor is 1, and
            // NUMBER and unlisted ranges also return 32767.
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return 327;
                case Ranges.TEMPERATURE_B:
                    return 3276;
                case Ranges.RELATIVEUMIDITY_A:
                    return 100;
                case Ranges.PRESSURE_A:
                    return 327;
                case Ranges.PRESSURE_B:
                    return 3276;
                case Ranges.PRESSURE_C:
                    return 32.76;
                case Ranges.VOLTAGE_A:
                    return 32;
                case Ranges.VOLTAGE_B:
                    return 3276;
                case Ranges.CURRENT_A:
                    return 32;
                case Ranges.CURRENT_B:
                    return 3276;
                case Ranges.RESISTANCE_A:
                    return 327;
                case Ranges.RESISTANCE_B:
                    return 3276;
                case Ranges.RESISTANCE_C:
                    return 32767;
                case Ranges.ENTHALPY:
                    return 327;
                case Ranges.DISTANCE_CM:
                    return 327;
                case Ranges.PERCENTUAL:
                    return 100;
                case Ranges.NUMBER:
                    return 32767;
                default:
                    return 32767;
            }
        }

        /// <summary>
        /// Selezione formato asse Y
        /// </summary>
        /// <param name="range"></param>
        /// <returns></returns>
        public static string GetYFormat(Ranges range)
        {
            // Decimal places for showing Y. VOLTAGE_A and CURRENT_A, scaled by 1000, show three
            // decimals; RESISTANCE_C and NUMBER, unscaled, show none. Ranges without a case get
            // one decimal.
            switch (range)
            {
                case Ranges.TEMPERATURE_A:
                    return "{0:0.00}";
                case Ranges.TEMPERATURE_B:
                    return "{0:0.0}";
                case Ranges.RELATIVEUMIDITY_A:
                    return "{0:0.0}";
                case Ranges.PRESSURE_A:
                    return "{0:0.0}";
                case Ranges.PRESSURE_B:
                    return "{0:0.0}";
                case Ranges.PRESSURE_C:
                    return "{0:0.00}";
                case Ranges.VOLTAGE_A:
                    return "{0:0.000}";
                case Ranges.VOLTAGE_B:
                    return "{0:0.0}";
                case Ranges.CURRENT_A:
                    return "{0:0.000}";
                case Ranges.CURRENT_B:
                    return "{0:0.0}";
                case Ranges.RESISTANCE_A:
                    return "{0:0.00}";
                case Ranges.RESISTANCE_B:
                    return "{0:0.0}";
                case Ranges.RESISTANCE_C:
                    return "{0:0}";
                case Ranges.ENTHALPY:
                    return "{0:0.0}";
                case Ranges.DISTANCE_CM:
                    return "{0:0.00}";
                case Ranges.PERCENTUAL:
                    return "{0:0.0}";
                case Ranges.NUMBER:
                    return "{0:0}";
                default:
                    return "{0:0.0}";
            }
        }


        public const int MAX_POINTS=30;     // Numero massimo numero di punti di una curva
        public const int START_USER_IDS = 10000; //IDs per gli user EU
        public const int START_PROJECTUSER_IDS = 90000; //IDs per gli user EU di progetto

        [BinSerializable(1)] 
        public String Name;
        [BinSerializable(2)]
        public String Remark;
        [BinSerializable(3)]
        public int ID;

        [BinSerializable(4)]
        public String UnitX;
        [BinSerializable(5)]
        public String UnitY;
        /// <summary>
        /// FormatX and FormatY are composite format strings in the style returned by GetXFormat and
        /// GetYFormat.
        /// </summary>
        [BinSerializable(6)]
        public String FormatX;
        [BinSerializable(7)]
        public String FormatY;
        /// <summary>
        /// FormulaX and FormulaY map stored values to display units, and FormulaXInv and
        /// FormulaYInv go the other way. Only the two inverse strings are evaluated in this class,
        /// each with Me bound to the input value.
        /// </summary>
        [BinSerializable(8)]
        public String FormulaX;
        [BinSerializable(9)]
        public String FormulaY;
        [BinSerializable(10)]
        public String FormulaXInv;
        [BinSerializable(11)]
        public String FormulaYInv;

        /// <summary>
        /// MinXValue and MaxXValue are the X span in display units. GetTable converts them through
        /// FormulaXInv into the ushort minvalue and maxvalue that open and close each packed table.
        /// </summary>
        [BinSerializable(12)]
        public double MinXValue;
        [BinSerializable(13)]
        public double MaxXValue;
        /// <summary>
        /// Points holds EUPoint items. The foreach loops and explicit casts in this class throw
        /// InvalidCastException on any other element type.
        /// </summary>
        [BinSerializable(14)]
        public ArrayList Points;
        [BinSerializable(15)]
        public Ranges Range;
        [BinSerializable(16)]
        public ADCSetting.ADCChannelType CompatibleHardwareType;
        /// <summary>
        /// CustomProjectEU, like Offset below, carries no BinSerializable attribute, unlike the
        /// fields above it.
        /// </summary>
        public bool CustomProjectEU;

        public int Offset; //Offset del dato EU (In caso di ADC tale dato viene impostato dalla DataNode per la quale la EU viene selezionata)

        /// <summary>
        /// OpenOrCreate means a missing path gets a new empty file before deserialization is
        /// attempted. The cast throws InvalidCastException if the deserialized root is not an EU.
        /// </summary>
        public static EU Load(string filename) 
        {
            FileStream s = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite);
            EU eu = (EU)new BinarySerializer().Deserialize(s);
            s.Close();
            return eu;
        }
        public void Save(string filename)
        {
            // FileMode.Create truncates an existing file, so its previous contents are replaced by
            // this object's serialized form.
            FileStream s = new FileStream(filename, FileMode.Create, FileAccess.Write);
            new BinarySerializer().Serialize(s, this);
            s.Close();
        }
        /// <summary>
        /// Appends at the end of Points without sorting. GetTable, the table writers and
        /// InverseValue treat consecutive list entries as curve segments, so the call order is the
        /// curve order.
        /// </summary>
        public void Add(double x, double y)
        {
            EUPoint p = new EUPoint();
            p.X = x;
            p.Y = y;
            Points.Add(p);
        }

        public double GetMinYValue()
        {
            // A linear scan starting from double.MaxValue, so an empty Points returns
            // double.MaxValue instead of throwing.
            double minval = double.MaxValue;
            foreach (EUPoint p in Points)
            {
                if (p.Y < minval)
                    minval = p.Y;
            }
            return minval;
        }
        public double GetMaxYValue()
        {
            // Starts from double.MinValue; with no points that value is returned unchanged.
            double maxval = double.MinValue;
            foreach (EUPoint p in Points)
            {
                if (p.Y > maxval)
                    maxval = p.Y;
            }
            return maxval;
        }

        public double GetMinXValue()
        {
            // Same scan over X. List order does not matter here, so these four scans work on
            // unsorted points too.
            double minval = double.MaxValue;
            foreach (EUPoint p in Points)
            {
                if (p.X < minval)
                    minval = p.X;
            }
            return minval;
        }
        public double GetMaxXValue()
        {
            // Largest X, or double.MinValue when Points is empty.
            double maxval = double.MinValue;
            foreach (EUPoint p in Points)
            {
                if (p.X > maxval)
                    maxval = p.X;
            }
            return maxval;
        }

        /// <summary>
        /// Serve a comparare il massimo valore del dato parametrico con il valore massimo raggiungibile
        /// con il datanode (DataNode.Range) tramite DataPoint.CheckValue 
        /// </summary>
        /// <returns></returns>
        public double GetMaxBinValue()
        {
            // The largest curve Y goes through FormulaYInv. With TEMPERATURE_A's Me*100 and a top
            // point of 85 °C, the result is 8500 in stored units.
            double maxval = GetMaxYValue();
            LorleLor.Math.DoubleParser parser = new LorleLor.Math.DoubleParser();
            parser.AddVariable("Me", maxval);
            return parser.Evaluate(FormulaYInv);
        }

        public double GetMinBinValue()
        {
            // Same as GetMaxBinValue but with the smallest Y. An empty curve feeds double.MaxValue
            // into the formula.
            double minval = GetMinYValue();
            LorleLor.Math.DoubleParser parser = new LorleLor.Math.DoubleParser();
            parser.AddVariable("Me", minval);
            return parser.Evaluate(FormulaYInv);
        }

        /// <summary>
        /// Pairs x[i] with y[i] for each index of x and appends them after the existing points. If
        /// y is shorter than x, y[i] throws IndexOutOfRangeException; extra y entries are ignored.
        /// </summary>
        public void AddRange(double[] x, double[] y)
        {
            EUPoint p;
            for (int i = 0; i < x.Length; i++)
            {
                p = new EUPoint();
                p.X = x[i];
                p.Y = y[i];
                Points.Add(p);
            }

        }
        /// <summary>
        /// Calcola il valore in x corrispondente al valore y (in binario, del file eu NON quello reale)
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        public double InverseValue(double val)
        {
            // Result when val lies in no segment.
            double retval = 0;
            //Inverte i punti in caso di valori in decrescita  -->usato ad esempio per la eu NTC10000/10000 "NTC-F"
            ArrayList PointsAsc = Points;
            // Only the first two points decide the direction, so the curve is taken as monotonic
            // in Y. A descending list is copied in reverse into a new ArrayList, and Points itself
            // is left in its order.
            if (Points.Count >= 2 && ((EUPoint)Points[0]).Y > ((EUPoint)Points[1]).Y)
            {
                //Invertire i punti perchè decrescenti 
                PointsAsc = new ArrayList(Points.Count);
                for (int n = Points.Count - 1; n >= 0; n--)
                {
                    PointsAsc.Add(Points[n]);

                }
            }

            // The first segment whose Y span contains val wins, with both ends inclusive. A val
            // equal to a shared vertex therefore uses the earlier segment in ascending order.
            for (int i = 0; i < PointsAsc.Count - 1; i++)
            {
                EUPoint pstart = (EUPoint)PointsAsc[i];
                EUPoint pend = (EUPoint)PointsAsc[i + 1];
                double m, q; //Retta
                if (val >= pstart.Y && val <= pend.Y)
                {
                    // Interpolates X from Y on the line x = m*y + q. With points (0,0) and
                    // (10,100) and val 50: m = 10/100 = 0.1, q = 10 - 0.1*100 = 0, and the result
                    // is 5.
                    double dx = (pend.X - pstart.X);
                    double dy = (pend.Y - pstart.Y);
                    m = dx/dy;
                    q = pend.X - m * pend.Y;

                    return (m * val + q);
                }
            }

            return retval;
        }

        /// <summary>
        /// Ritorna la tabella binaria per la UNIGO1 e UNIGO3 e le IO DDC100W (WinCE) CON zattino
        /// </summary>
        /// <returns></returns>
        public byte[] GetBinTableDDCWce()
        {
            // Layout is a 2-byte header, 8 bytes per segment and a 2-byte trailer; three points
            // give 2 + 2*8 + 2 = 20 bytes. With no points the computed size is negative and the
            // allocation throws.
            byte[] tmp = new byte[2 + (Points.Count - 1) * 8 + 2];
            byte[] buffer = new byte[2];
            double[] vals;
            double[] intcoef;
            double[] padcoef;
            short ic = 0;
            ushort minval, maxval;


            // GetTable supplies binary segment starts, slopes, intercepts and the binary X limits,
            // already reordered to ascending when the curve descends.
            GetTable(out vals, out intcoef, out padcoef, out minval, out maxval);

            // The byte cast keeps only the low 8 bits of the count.
            tmp[0] = (byte)(Points.Count);      //n° punti
            tmp[1] = 0;      //Raddoppio n° punti per DDC
            int ti = 2;
            int pad = 0;
            for (int i = 0; i < (Points.Count - 1); i++)
            {
                //16 bit Limite inferiore!!!
                buffer = BitConverter.GetBytes(Convert.ToUInt16(vals[i]));
                // vals[i] was rounded by Convert.ToUInt16, which throws OverflowException outside
                // 0..65535. BitConverter emits bytes in the machine's byte order, so a
                // little-endian host writes the low byte first.
                tmp[ti] = buffer[0]; tmp[ti + 1] = buffer[1];
                //16 bit Padding
                pad = 0;
                // Fixed-point slope: the loop takes the smallest pad for which coef * 2^(16 - pad)
                // stays below 32768, so ic approximates coef * 2^(16 - pad). A slope of 0.15259
                // fits at pad 0 as about 10000. For a slope of 2, pads 0 to 2 give 131072, 65536
                // and 32768, none below 32768, and pad 3 gives 16384.
                for (; pad < 16; pad++)
                {
                    if (((Math.Abs(intcoef[i])) * (1 << (16 - (pad)))) < 32768) //coef*2^(16-pad)<2^15
                    {
                        // The short cast truncates toward zero, so 0.15259 * 65536 ≈ 10000.1 is
                        // stored as 10000.
                        ic = (short)(intcoef[i] * (1 << (16 - (pad))));
                        break;
                    }
                }

                // ic is already a short, so this conversion keeps its value before it fills record
                // bytes 2 and 3.
                buffer = BitConverter.GetBytes(Convert.ToInt16(ic));
                tmp[ti + 2] = buffer[0]; tmp[ti + 3] = buffer[1];
                //16 bit Padding
                buffer = BitConverter.GetBytes(Convert.ToInt16(padcoef[i]));
                // The intercept from GetTable was rounded by Convert.ToInt16, which throws
                // OverflowException outside -32768..32767.
                tmp[ti + 4] = buffer[0]; tmp[ti + 5] = buffer[1];
                //1 bit segno padding
                tmp[ti + 6] = (byte)(pad & 15);
                // Byte 7 is a fixed 0xEF marker found only in this layout, which is why its
                // records are 8 bytes rather than 7.
                tmp[ti + 7] = 0xEF;
                ti += 8;
            }
            

            // minval overwrites the lower limit the loop wrote into the first record, so the table
            // starts at the binary MinXValue rather than at the first point's X.
            buffer = BitConverter.GetBytes(minval);
            tmp[2] = buffer[0]; tmp[3] = buffer[1];
            buffer = BitConverter.GetBytes(maxval);
            // After the loop ti sits just past the last record, where the binary MaxXValue closes
            // the table.
            tmp[ti] = buffer[0]; tmp[ti + 1] = buffer[1];
                                   

            return tmp;
        }
 
        /// <summary>
        /// Ritorna la tabella binaria per la UNIGO1 e UNIGO3 SENZA zattino
        /// </summary>
        /// <returns></returns>
        public byte[] GetBinTable()
        {
            // Same segment encoding as GetBinTableDDCWce, but with a 1-byte header and 7-byte
            // records without the marker byte. Three points give 1 + 2*7 + 2 = 17 bytes.
            byte[] tmp = new byte[1 + (Points.Count-1)*7 + 2];
            byte[] buffer = new byte[2];
            double[] vals;
            double[] intcoef;
            double[] padcoef;
            short ic = 0;
            ushort minval, maxval;


            GetTable(out vals, out intcoef, out padcoef, out minval, out maxval);

            // Only the count byte precedes the records, so they start at offset 1.
            tmp[0] = (byte)(Points.Count); //n° punti
            int ti = 1;
            int pad = 0;
            for (int i = 0; i < (Points.Count-1); i++)
            {
                //16 bit Limite inferiore!!!
                buffer = BitConverter.GetBytes(Convert.ToUInt16(vals[i]));
                tmp[ti] = buffer[0];    tmp[ti+1] = buffer[1]; 
                //16 bit Padding
                pad = 0;
                for (; pad < 16; pad++)
                {
                    // The shift search is identical in all three writers, so a change to the slope
                    // encoding has to be made in each of them.
                    if (((Math.Abs(intcoef[i])) * (1 << (16 - (pad)))) < 32768 ) //coef*2^(16-pad)<2^15
                    {
                        ic = (short)(intcoef[i] * (1 << (16 - (pad))));
                        break;
                    }
                }

                buffer = BitConverter.GetBytes(Convert.ToInt16(ic));
                tmp[ti+2] = buffer[0]; tmp[ti+3] = buffer[1];
                //16 bit Padding
                buffer = BitConverter.GetBytes(Convert.ToInt16(padcoef[i]));
                tmp[ti + 4] = buffer[0]; tmp[ti + 5] = buffer[1];
                //1 bit segno padding
                tmp[ti + 6] = (byte)(pad & 15);
                ti += 7;
            }

            buffer = BitConverter.GetBytes(minval);
            // minval replaces the first record's lower limit at offsets 1 and 2.
            tmp[1] = buffer[0]; tmp[2] = buffer[1];
            buffer = BitConverter.GetBytes(maxval);
            // maxval fills the two trailing bytes at offset 1 + (n-1)*7.
            tmp[ti] = buffer[0]; tmp[ti + 1] = buffer[1];


            return tmp;
        }

        /// <summary>
        /// Ritorna la tabella binaria per la SA Board
        /// </summary>
        /// <returns></returns>
        public byte[] GetBinTableSA()
        {
            // No header: n points give n * 7 bytes, that is n - 1 segment records plus one 7-byte
            // closing record. Three points give 21 bytes.
            byte[] tmp = new byte[Points.Count * 7 ];

            byte[] buffer = new byte[2];
            double[] vals;
            double[] intcoef;
            double[] padcoef;
            short ic = 0;
            ushort minval, maxval;


            GetTable(out vals, out intcoef, out padcoef, out minval, out maxval);

            // Records start at offset 0 because there is no count byte.
            int ti = 0;
            int pad = 0;
            for (int i = 0; i < (Points.Count - 1); i++)
            {
                //16 bit Limite inferiore!!!
                buffer = BitConverter.GetBytes(Convert.ToUInt16(vals[i]));
                tmp[ti] = buffer[0]; tmp[ti + 1] = buffer[1];
                //16 bit Padding
                pad = 0;
                for (; pad < 16; pad++)
                {
                    if (((Math.Abs(intcoef[i])) * (1 << (16 - (pad)))) < 32768) //coef*2^(16-pad)<2^15
                    {
                        ic = (short)(intcoef[i] * (1 << (16 - (pad))));
                        break;
                    }
                }

                buffer = BitConverter.GetBytes(Convert.ToInt16(ic));
                tmp[ti + 2] = buffer[0]; tmp[ti + 3] = buffer[1];
                //16 bit Padding
                buffer = BitConverter.GetBytes(Convert.ToInt16(padcoef[i]));
                tmp[ti + 4] = buffer[0]; tmp[ti + 5] = buffer[1];
                //1 bit segno padding
                tmp[ti + 6] = (byte)(pad & 15);
                ti += 7;
            }

            buffer = BitConverter.GetBytes(minval);
            // minval overwrites the first record's lower limit at offsets 0 and 1.
            tmp[0] = buffer[0]; tmp[1] = buffer[1];
            buffer = BitConverter.GetBytes(maxval);
            // The closing record holds maxval followed by five zero bytes in the slope, intercept
            // and shift positions.
            tmp[ti] = buffer[0]; tmp[ti + 1] = buffer[1];
            //Terzo e ultimo campo di via
            //Last value if 0x00 otherwise LoggerC will ignore this EU
            tmp[ti + 2] = 0x00; tmp[ti + 3] = 0x00; tmp[ti + 4] = 0x00; tmp[ti + 5] = 0x00;
            tmp[ti + 6] = 0x00;

            return tmp;
        }

        /// <summary>
        /// Ritorna il vettore dei valori binari [val] con i relativi coefficienti per la retta  
        /// nel formato  y = k*x+q  
        /// </summary>
        /// <param name="val">Valori binari</param>
        /// <param name="a">Coefficienti k relativi a val</param>
        /// <param name="b">Coefficienti q relativi a val</param>
        /// <param name="minvalue">Ritorna minimo valore del campo binario</param>
        /// <param name="maxvalue">Ritorna massimo valore del campo binario</param>
        public void GetTable(out double[] val, out double[] a, out double[] b, out ushort minvalue, out ushort maxvalue)
        {
            // Two parsers keep the X and Y formulas apart, and each binds Me before every Evaluate
            // call.
            LorleLor.Math.DoubleParser parser = new LorleLor.Math.DoubleParser();
            LorleLor.Math.DoubleParser parserY = new LorleLor.Math.DoubleParser();
            parser.AddVariable("Me", 0);
            parserY.AddVariable("Me", 0);

            // The arrays have one slot per point, but only val fills them all; a and b get one
            // entry per segment, and their last slot stays 0.
            val = new double[Points.Count];
            a = new double[Points.Count];
            b = new double[Points.Count];

            for (int i = 0; i < (Points.Count - 1); i++)
            {
                EUPoint pstart = (EUPoint)Points[i];
                EUPoint pend = (EUPoint)Points[i + 1];
                // Slopes are computed in binary units. With INPUT_010V's Me*6553.5 and
                // TEMPERATURE_A's Me*100, points (0,0) and (10,100) give dx = 65535, dy = 10000
                // and a = 10000 / 65535 ≈ 0.15259.
                double dx = (pend.X - pstart.X);
                double dy = (pend.Y - pstart.Y);
                parser.SetVariableValue("Me", dx);
                parserY.SetVariableValue("Me", dy);

                // Applying the inverse formulas to differences equals the difference of the
                // converted end points when the formulas are proportional, as the Me*k forms from
                // GetXInvFormula and GetYInvFormula are.
                dx = parser.Evaluate(FormulaXInv);
                dy = parserY.Evaluate(FormulaYInv);

                parser.SetVariableValue("Me", pend.X);
                parserY.SetVariableValue("Me", pend.Y);
                a[i] = (dy / dx); // a * x + b
                parser.SetVariableValue("Me", pend.X);
                parserY.SetVariableValue("Me", pend.Y);
                // The intercept is anchored at the segment's end point, so the line passes through
                // it in binary units. For the example above, b = 100*100 - 0.15259 * 65535 = 0.
                b[i] = parserY.Evaluate(FormulaYInv) - ((a[i]) * (parser.Evaluate(FormulaXInv))); // a * x + b
                parser.SetVariableValue("Me", pstart.X);
                // val[i] is the binary X of the segment start, the lower limit that each packed
                // record begins with.
                val[i] = parser.Evaluate(FormulaXInv);
            }

            // The last point adds the final boundary, so val has one more entry than there are
            // segments. With no points, the index Points.Count - 1 makes ArrayList throw
            // ArgumentOutOfRangeException.
            parser.SetVariableValue("Me", ((EUPoint)Points[Points.Count - 1]).X);
            val[Points.Count - 1] = parser.Evaluate(FormulaXInv);
            parser.SetVariableValue("Me", MinXValue);
            // The int cast truncates first, then Convert.ToUInt16 throws OverflowException for a
            // negative or over-65535 result. With INPUT_010V, MinXValue 0 and MaxXValue 10 give 0
            // and 65535.
            minvalue = Convert.ToUInt16((int)parser.Evaluate(FormulaXInv));
            parser.SetVariableValue("Me", MaxXValue);
            maxvalue = Convert.ToUInt16((int)parser.Evaluate(FormulaXInv));

            // val is reversed whole, while a and b reverse all but their unused last slot. Each
            // record's lower limit is then the smaller end of the segment whose slope and
            // intercept it carries.
            if (Points.Count >= 2 && (val[0] > val[1]))
            {
                //Invertire i punti perchè decrescenti 
                Array.Reverse(val);
                Array.Reverse(a, 0, a.Length - 1);
                Array.Reverse(b, 0, b.Length - 1);
            }

            
        }


    }

    /// <summary>
    /// One curve vertex in display units as entered; GetTable converts it with the owning EU's
    /// inverse formulas.
    /// </summary>
    [FileVersion("CFG_V01")] 
    public class EUPoint : IComparable
    {
        public EUPoint()
        {
            X = 0;
            Y = 0;
        }



        [BinSerializable(1)] 
        public double X;
        [BinSerializable(2)]
        public double Y;

        /// <summary>
        /// Orders by X alone, so points with equal X and different Y compare as 0. The cast throws
        /// InvalidCastException for a non-EUPoint argument, and a NaN X fails both tests and
        /// returns -1.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (X > ((EUPoint)obj).X)
                return 1;
            if (X == ((EUPoint)obj).X)
                return 0;
            else return -1;
        }

    }

}
