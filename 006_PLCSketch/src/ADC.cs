/*
 * Models one analog input channel: an offset and an averaging value packed into a three-byte
 * Buffer, plus serialized fields such as the sensor ID and the sample count. Static helpers turn a
 * sample count into an averaging time or its display text, picking the formula by PLC type or by
 * the board's sampling-time mode. The sensor ID selects an EU record whose name, range and
 * formulas are copied onto the PLC variable of the same name.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using PLCSketch.Resources;
namespace PLCSketch
{
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class ADC : IO
    {
        [FieldCombo("ADCRemoteAverage")]
        [BinSerializable(10)]
        public bool RemoteAverage;
        public ushort BinValue;
        public short EUValue;
        public bool Result;
        private const int OFFSET = 0;
        private const int AVERAGE = 1;

        /// <summary>
        /// Uses the upper five bits of Buffer[1] and returns them unshifted. The setter keeps the
        /// low three offset bits and ORs the value in unmasked, so 144 (0x90) leaves those bits as
        /// they were.
        /// </summary>
        [FieldCombo("ADCAverage")]
        public byte ADCAverage
        {
            get { return((byte)(Buffer[AVERAGE] & 0xf8)); }
            set
            {
                Buffer[AVERAGE] = (byte)((Buffer[AVERAGE] & (0xf8^0xff)) | value);
            }
        }
        
        [BinSerializable(100)]
        public byte[] Buffer;
        
        /// <summary>
        /// An 11-bit offset from 0 to 2047: Buffer[0] holds the low byte and the low three bits of
        /// Buffer[1] hold the rest, and any higher bits are dropped. For example, 1000 (0x3E8)
        /// stores 0xE8 and 3, and reads back as 3&lt;&lt;8 | 0xE8.
        /// </summary>
        [FieldText("ADCOffset", ExTextBox.Filters.decimalOnly, 3)]
        public int ADCOffset
        {
            get {return (Buffer[AVERAGE] & 7) << 8 | Buffer[OFFSET]; }
            set { Buffer[OFFSET] = (byte)(value & 0xff);
                Buffer[AVERAGE] = (byte)(Buffer[AVERAGE] & 0xf8);
                Buffer[AVERAGE] = (byte)(Buffer[AVERAGE] | (value >> 8 & 7));
            }
        }

        [BinSerializable(101)]
        public int SensorID;

        [BinSerializable(102)]
        public byte Samples;

        [BinSerializable(105)]
        public short a;
        [BinSerializable(106)]
        public short b;
        [BinSerializable(107)]
        public double Offset;
        [BinSerializable(108)]
        public ADCSetting.ADCChannelType CompatibleHardwareType;
        public int Type() { return 3; }
        public ADC()
        {
            // Buffer must exist before the offset and average setters below index into it.
            Buffer = new byte[3];
            Name = "AI";
            SensorID = 1;
            Remark = "";
            Address = "";
            ADCOffset = 0;
            Samples = 20;
            ADCAverage = 144;
        }
        /// <summary>
        /// "{1}" prints the second argument. With 20 samples this gives "200 ms" in mode 1 and
        /// "1.00 sec" in mode 3, which matches AverageTime's 20*50 ms. Any other mode gives "".
        /// </summary>
        public static String AverageTimeDescription(PLC plc, byte samples)
        {
            if (plc.Settings.Boards.ADCSamplingTime == 1)
            {
                return string.Format("{1} ms", samples, samples * 10);
            }
            else if (plc.Settings.Boards.ADCSamplingTime == 2)
            {
                return string.Format("{1} ms", samples, samples * 30);
            }
            else if (plc.Settings.Boards.ADCSamplingTime == 3)
            {
                return string.Format("{0:##0.00 sec}", samples / 20.0f);
            }
            else
                return "";

        }
        public static String AverageTimeDescriptionDDCCompact(PLC plc, int samples)
        {
            return string.Format("{0:0.0} sec", samples / 10.0);
        }
        /// <summary>
        /// Uses integer division, so 300 gives "3.0 sec" and 150 gives "1.0 sec".
        /// </summary>
        public static String AverageTimeDescription2(PLC plc, int samples)
        {
            return string.Format("{0:0.0} sec", samples / 100);
        }
        /// <summary>
        /// Counts from 1 to 200 are scheduling ticks, 201 to 220 are steps of 200 ticks, and above
        /// 220 are steps of 6000 ticks shown in minutes. With 10 ms ticks, 210 gives "20.0 sec" and
        /// 225 gives "5.0 min".
        /// </summary>
        public static String AverageTimeDescriptionDDCWce(DDCWce plc, int samples)
        {
            if (samples == 0)
                return ResStrings.STRING_NOAVERAGE;
            if (samples >= 1 && samples <= 50)
                return string.Format("{0:0} ms", samples * plc.SchedulingMilliseconds());
            if (samples >= 51 && samples <= 200)
                return string.Format("{0:0.0} sec", samples * plc.SchedulingMilliseconds() / 1000.0f);
            if (samples >= 201 && samples <= 220)
                return string.Format("{0:0.0} sec", (samples - 200) * 200 * plc.SchedulingMilliseconds() / 1000.0f);
            return string.Format("{0:0.0} min", (samples - 220) * 6000 * plc.SchedulingMilliseconds() / 1000.0f / 60.0f);
   
        }
        public static int AverageTime(PLC plc, byte samples)
        {
            if (plc.Settings.Boards.ADCSamplingTime == 1)
                return samples * 10;
            else if (plc.Settings.Boards.ADCSamplingTime == 2)
                return samples * 30;
            else if (plc.Settings.Boards.ADCSamplingTime == 3)
                return samples * 50;
            else
                return 0;

        }
        /// <summary>
        /// On a StandAlonePLC, Samples is a code: 1, 2 and 3 become 100, 300 and 1000 and show as
        /// 1.0, 3.0 and 10.0 sec, while any other code shows "0.0 sec".
        /// </summary>
        public String AverageTimeDescription(PLC plc)
        {
            if (plc is StandAlonePLC)
            {
                int ms = 0;
                if (Samples == 1)
                    ms = 100;
                else if (Samples == 2)
                    ms = 300;
                else if (Samples == 3)
                    ms = 1000;

                return AverageTimeDescription2(plc, ms);
            }
            else
                return AverageTimeDescription(plc, Samples);
        }
        /// <summary>
        /// Uses the sampling-time formula for every PLC type, without the StandAlonePLC code
        /// mapping.
        /// </summary>
        public int AverageTime(PLC plc)
        {
            return AverageTime(plc, Samples);
        }
        public String SensorName()
        {
            return SensorName(ref SensorID);
        }

        /// <summary>
        /// Any ID with no EU record is rewritten to 0x8000 through ref, so the instance overload
        /// resets SensorID itself.
        /// </summary>
        public static String SensorName(ref int sensorid)
        {
            if (sensorid == 0x80)
                return App.Resources.GetString("ADC_TYPE_0080");
            if (sensorid == 0x8000)
                return App.Resources.GetString("ADC_SENSOR_8000");

            EU eu = App.GetEU(sensorid);

            if (eu == null)
            {
                sensorid = 0x8000;
                return App.Resources.GetString("ADC_SENSOR_8000");
            }
            
            return eu.Name;


        }

        public void FillVariableByEU(PLC plc)
        {
            // Nothing changes for 0x8000, or when either the variable lookup or the EU lookup
            // fails.
            if (SensorID == 0x8000) return;

            Variable v = plc.GetVariableByName(Name);
            EU eu = App.GetEU(SensorID);
            if (v != null && eu != null)
            {
                v.EU = eu.UnitY;
                v.MinValue = eu.GetMinBinValue();
                v.MaxValue = eu.GetMaxBinValue();
                v.Formula = eu.FormulaY;
                v.InvFormula = eu.FormulaYInv;
                v.Digits = v.GetDigits(eu.FormatY);
            }
        }

        /// <summary>
        /// Creates a read-only analog input with this input's name and address.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            return new IOVariable
            {
                Name = Name,
                Type = Pin.Types.AnalogInput,
                Address = Address,
                Readable = true,
                Writeable = false
            };

        }
    }
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class ADCExtended : ADC
    {
        [BinSerializable(200)]
        public byte[] ConfigurationBuffer;
        /// <summary>
        /// Runs after the ADC constructor, so the base defaults are kept.
        /// </summary>
        public ADCExtended()
        {
            ConfigurationBuffer = new byte[16];
        }
    }
}
