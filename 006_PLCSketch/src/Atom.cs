/*
 * Holds the settings for one signal point: its name, data type, scaling formula text, display
 * digits, units, texts for the zero and one states, deadband and value range. Fields tagged with
 * ordinal attributes are written and read by a binary serializer, and Clone uses that serializer
 * to build a copy by a round trip through a memory stream. Format turns Digits into a composite
 * format string, while Len and TypeName read per-type tables indexed by Type.
 */
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;
using System;
using System.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class Atom: ICloneable
    {
        [BinSerializable(1)]
        public string Name;
        [BinSerializable(2)]
        public string Remark;
        [BinSerializable(3)]
        public Pin.Types Type;

        [BinSerializable(4)]
        public string Formula;
        [BinSerializable(5)]
        public string InvFormula;

        [BinSerializable(6)]
        public ushort Digits;
        [BinSerializable(7)]
        public string EU;

        [BinSerializable(8)]
        public string ZeroText;
        [BinSerializable(9)]
        public string OneText;

        [BinSerializable(10)]
        public double Deadband;

        [BinSerializable(11)]
        public double MinValue;
        [BinSerializable(12)]
        public double MaxValue;

        [BinSerializable(13)]
        public int Reserved1;
        [BinSerializable(14)]
        public string Reserved2;

        [BinSerializable(15)]
 		public string Reserved3;

        public Atom()
        {
            Name = "";
            Formula = "Me/100";
            Remark = "";
            InvFormula = "Me*100";
            Reserved2 = "";
            Reserved3 = "";
            // Deadband, MinValue, MaxValue and Reserved1 are not set here, so they keep their
            // default of 0.
            Digits = 0;
            EU = "";
            ZeroText = "";
            OneText = "";
            Type = Pin.Types.Float;
        }

        public object Clone()
        {
            var ms = new MemoryStream();
            var br = new BinarySerializer();

            br.Serialize(ms, this);
            // The stream is rewound before reading because serializing leaves its position at the
            // end.
            ms.Position = 0;
            Atom b = (Atom)br.Deserialize(ms);
            ms.Close();
            return b;
        }

        public string Format
        {
            get
            {
                var fmt = "{0:#0";

                if (Digits > 0)
                    fmt += ".";

                // With Digits 2 the string "{0:#0." becomes "{0:#0.00}", and with Digits 0 the
                // result is "{0:#0}".
                fmt = fmt.PadRight(Digits + fmt.Length, '0');
                fmt += "}";

                return fmt;
            }
        }

        public virtual int Len()
        {
            // The enum value of Type is the table index, so it must fall within the table's
            // bounds.
            return RalroVio.Controls.Pin.TypeLen[(int)Type];
        }

        public virtual string TypeName()
        {
            return RalroVio.Controls.Pin.TypeStrings[(int)Type];
        }

        public virtual bool IsEqual(Atom atm)
        {
            // Only Type is compared.
            return Type == atm.Type;
        }
    }
}
