/*
 * Watch describes one PLC value shown in a watch view. Its name, address, bit, type, scaling
 * formulas, units, format and on/off texts are marked for binary serialization. The chart, editing
 * flag and the Value, euValue, hexValue and result fields hold runtime state and carry no
 * serialization attribute. Three constructors set either defaults or the given settings.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

using LorleLor;
using RalroVio;
using RalroVio.Controls;
using SelriVo.Designer;
using LorleLor.Serialization;

using PLCSketch.UI;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class Watch
    {
        [BinSerializable(1)]
        public string Name;
        [BinSerializable(2)]
        public string Remark;
        [BinSerializable(3)]
        public string Address;
        [BinSerializable(4)]
        public int AbsoluteAddress;
        [BinSerializable(5)]
        public byte Bit;
        [BinSerializable(6)]
        public bool Readonly;
        [BinSerializable(7)]
        public Pin.Types Type;
        [BinSerializable(8)]
        public Point Location;
        [BinSerializable(9)]
        public string Formula;
        [BinSerializable(10)]
        public string InvFormula;
        [BinSerializable(11)]
        public string EU;
        [BinSerializable(12)]
        public string Format;
        [BinSerializable(13)]
        public string OneText;
        [BinSerializable(14)]
        public string ZeroText;
        [BinSerializable(15)]
        public string ReservedString1;
        [BinSerializable(16)]
        public string ReservedString2;
        [BinSerializable(17)]
        public string ReservedString3;
        [BinSerializable(18)]
        public int Len;
        [BinSerializable(19)]
        public int ReservedInt2;

        /// <summary>
        /// Not marked for serialization, so these start from constructor or type defaults on each
        /// new Watch rather than from stored data.
        /// </summary>
        public UIGraph Chart;
        public bool Modifyng;
        // Internal data used by Debugger
        public string Value;
        public double eudblValue;
        public string euValue;
        public string hexValue;
        public bool result;
        /// <summary>
        /// StructureName reads and writes Formula itself, so for a structure watch the name and the
        /// formula share one stored string.
        /// </summary>
        public string StructureName 
        {
            get{return Formula;}
            set{Formula = value;}
        }
        /// <summary>
        /// Starts true on every new instance, whichever constructor runs.
        /// </summary>
        public bool waitinititialvalue = true;

        // ReservedString1=="E" - Expanded structure  
        // ReservedString1=="C" - Collapsed structure
        public Watch()
        {
            // Defaults: read-only, PLC_BYTE, ON/OFF texts, empty strings elsewhere, Value "0" and
            // hexValue "0x00".
            ReservedString1 = "";
            ReservedString2 = "";
            ReservedString3 = "";

            Len = 0;
            ReservedInt2 = 0;

            Name = "";
            Remark = "";
            Address = "";
            AbsoluteAddress = 0;
            Bit = 0;
            Formula = "";
            InvFormula = "";
            OneText = "ON";
            ZeroText = "OFF";
            EU = "";
            Value = "";
            Format = "";
            Readonly = true;
            Value = "0";
            hexValue = "0x00";
            Type = Pin.Types.PLC_BYTE;
            Location = new Point(0, 0);
        }

        public Watch(string name, string remark, string address, int absoluteaddress, Pin.Types type, bool breadonly, string Formula, string InvFormula, 
            string EU, string Format, string OneText, string ZeroText, int len)
        {
            // Unlike the parameterless constructor, Value, hexValue and euValue stay null and Bit
            // stays 0; Location is (0, 0) as the Point default.
            ReservedString1 = "";
            ReservedString2 = "";
            ReservedString3 = "";

            Name = name;
            Remark = remark;
            Address = address;
            Readonly = breadonly;
            AbsoluteAddress = absoluteaddress;
            Type = type;
            this.Formula = Formula;
            this.InvFormula = InvFormula;
            this.EU = EU;
            this.OneText = OneText;
            this.ZeroText = ZeroText;
            this.Format = Format;
            this.Len = len;
        }

        /// <summary>
        /// Same as the constructor above but also stores Bit; Value, hexValue and euValue likewise
        /// stay null.
        /// </summary>
        public Watch(string name, string remark, string address, int absoluteaddress, byte bit, Pin.Types type, bool breadonly, string Formula, string InvFormula,
            string EU, string Format, string OneText, string ZeroText, int len)
        {
            ReservedString1 = "";
            ReservedString2 = "";
            ReservedString3 = "";

            Name = name;
            Remark = remark;
            Address = address;
            AbsoluteAddress = absoluteaddress;
            Readonly = breadonly;
            Type = type;
            Bit = bit;
            this.Formula = Formula;
            this.InvFormula = InvFormula;
            this.EU = EU;
            this.OneText = OneText;
            this.ZeroText = ZeroText;
            this.Format = Format;
            this.Len = len;
        }
    } 
}
