/*
 * Describes one OPC item: its ID, driver, address, data types, scaling formulas and display
 * settings, all stored by XMLSerializer as fields tagged XMLSerialize. The read-only properties
 * ending in Formatted build display strings from those fields. GetHMIFormat maps a .NET numeric
 * format string to a plain pattern.
 */
using System;
using SelriVo.Serialization;

namespace SelriVo.Serialization
{
    [XMLSerializableClass]
    public class OPCItemElement
    {
        [XMLSerialize]
        public string ItemID;
        [XMLSerialize]
        public string Description;
        [XMLSerialize]
        public NativeItemType ItemType;
        [XMLSerialize]
        public string CanonicalDataType;
        [XMLSerialize]
        public string NativeDataType;
        [XMLSerialize]
        public Drivers Driver;
        [XMLSerialize]
        public byte DDCCode;
        [XMLSerialize]
        public string Address;
        [XMLSerialize]
        public int Len;       
        [XMLSerialize]
        public int Bit;
        [XMLSerialize]
        public int SamplingRate;
        [XMLSerialize]
        public string OneText;
        [XMLSerialize]
        public string ZeroText;
        [XMLSerialize]
        public string Formula;
        [XMLSerialize]
        public string InvFormula;
        [XMLSerialize]
        public string Format;
        [XMLSerialize]
        public string UM;
        [XMLSerialize]
        public double Min;
        [XMLSerialize]
        public double Max;
        [XMLSerialize]
        public double Deadband;
        [XMLSerialize]
        public int Reference;
        [XMLSerialize]
        public int ProtocolFlags;

        /// <summary>
        /// This field is not tagged, so it is never written, and it is false again after loading or
        /// cloning, as the constructor sets it.
        /// </summary>
        public bool GroupNode;

        public string ItemIDFormatted
        {
            get{return ItemID;}
        }

        public string DriverFormatted
        {
            get { return Driver.ToString(); }
        }
        public string ReferenceFormatted
        {
            get { return Reference.ToString(); }
        }

        /// <summary>
        /// Digital items show the bit in parentheses, and all others show the length, with DDCCode
        /// as two hex digits. For example, DDCCode 1, Address "00000" and Len 1 give "01.00000:1",
        /// and a digital item with Bit 3 gives "01.00000:(3)".
        /// </summary>
        public string AddressFormatted
        {
            get 
            {
                if (ItemType == NativeItemType.Digital)
                    return String.Format("{0:X2}.{1:X8}:({2})", DDCCode, Address, Bit);
                else
                    return String.Format("{0:X2}.{1:X8}:{2}", DDCCode, Address, Len);
            }
        }

        /// <summary>
        /// These defaults are also what members keep when their elements are missing from a loaded
        /// file. With ItemType Binary, AddressFormatted takes the length branch.
        /// </summary>
        public OPCItemElement()
            : base()
        {
            ItemID = "";
            Description = "";
            Reference = 0;
            ProtocolFlags = 0;
            Driver = Drivers.DRIVER_EZ80PLUS;
            CanonicalDataType = "System.String";
            NativeDataType = "System.Byte";
            Min = 0;
            GroupNode = false;
            Max = 1000;
            SamplingRate = 1000;
            Format = "";
            Formula = "";
            InvFormula = "";            
            Len = 1;
            Address = "00000";
            DDCCode = 1;
            ItemType = NativeItemType.Binary;
            Deadband = 0;
            UM = "";

        }

        /// <summary>
        /// Only the ten exact strings listed are recognized, and the forms with and without the
        /// leading '#' map to the same pattern. For example, "{0:#0.00}" and "{0:0.00}" both give
        /// "0.00", and any other input, null included, falls through to "0".
        /// </summary>
        public static string GetHMIFormat(string csharpformat)
        {
            string hmiformat = "0";
            switch (csharpformat)
            {
                case "{0:#0}": hmiformat = "0"; break;
                case "{0:#0.0}": hmiformat = "0.0"; break;
                case "{0:#0.00}": hmiformat = "0.00"; break;
                case "{0:#0.000}": hmiformat = "0.000"; break;
                case "{0:#0.0000}": hmiformat = "0.0000"; break;
                case "{0:0}": hmiformat = "0"; break;
                case "{0:0.0}": hmiformat = "0.0"; break;
                case "{0:0.00}": hmiformat = "0.00"; break;
                case "{0:0.000}": hmiformat = "0.000"; break;
                case "{0:0.0000}": hmiformat = "0.0000"; break;

            }
            return hmiformat;
        }

    }
}
