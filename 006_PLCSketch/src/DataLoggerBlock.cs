/*
 * Defines a data logger code block: it builds the block's pins, keeps its settings in a 67-byte
 * configuration buffer held by PrimitiveModule, and publishes HMI nodes for the logged data. Most
 * properties are views on fixed offsets of that shared buffer rather than stored fields, so
 * setting one overwrites the same bits each time. CreateForLibrary has to create the pins before
 * it sets types and flags, because those setters also retype or hide pins by name.
 * AnalyzePinAndFillCfgBuffer later copies pin addresses and bit masks into the buffer and checks
 * the DB pin's structure against CreateCompatibleStruct. GenerateHMINode exposes the DB buffer,
 * part of the backup work buffer and the CLR input.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using LorleLor.Serialization;
using System.Xml.Serialization;

namespace PLCSketch
{
    //Versione
    [FileVersion("CFG_V01")]
    public class DataLoggerBlock : CodeBlock
    {

        #region Property_Interface
        /// <summary>
        /// This block has Property to show
        /// </summary>
        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// Retrives an array also of property subblocks
        /// </summary>
        /// <returns></returns>
        public override System.Collections.ArrayList GetProperties()
        {
            // Both properties read from the backup working buffer and are read-only: Samples at
            // address 2 as a DINT, and Index at address 6 as an INT.
            ArrayList arr = new ArrayList();

            Property p;
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBACKUPBUFFER_AREA;
            p.Name = "Samples";
            // A four-byte DINT at address 2 ends at 5, so the two-byte INT Index at 6 follows it
            // directly, and the two together cover bytes 2 to 7 of the buffer.
            p.Address = 2;
            p.Type = RalroVio.Controls.Pin.Types.DINT;
            p.ReadOnly = true;
            p.Remark = "Samples";
            arr.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBACKUPBUFFER_AREA;
            p.Name = "Index";
            p.Address = 6;
            p.Type = RalroVio.Controls.Pin.Types.INT;
            p.ReadOnly = true;
            p.Remark = "Index";
            arr.Add(p);

            return arr;
        }

        #endregion

        /// <summary>
        /// Builds a ready-to-place instance with nine pins and default settings. The pins must
        /// exist before the XType and flag setters run, because those setters look up X1 to X5, CLK
        /// and T by name. By then the constructor has already turned the pointer flags off, so each
        /// XType setter gives its pin the plain type rather than a pointer type.
        /// </summary>
        public static DataLoggerBlock CreateForLibrary()
        {
            DataLoggerBlock db = new DataLoggerBlock();
            db.Pins = new ArrayList();
            db.Pins.Clear();
            // X1 to X5 become the value fields of each record in CreateCompatibleStruct. The types
            // given here are set again by the XType assignments below, which also record the type
            // in the configuration buffer.
            db.Pins.Add(new RalroVio.Controls.Pin("X1", RalroVio.Controls.Pin.Types.UDINT, false, 0, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("X2", RalroVio.Controls.Pin.Types.UDINT, false, 1, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("X3", RalroVio.Controls.Pin.Types.UDINT, false, 2, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("X4", RalroVio.Controls.Pin.Types.UDINT, false, 3, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("X5", RalroVio.Controls.Pin.Types.UDINT, false, 4, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("T", RalroVio.Controls.Pin.Types.TIMEX, false, 5, 0));
            db.Pins.Add(new RalroVio.Controls.Pin("DB", RalroVio.Controls.Pin.Types.UDINTS, true, 1, 4));
            db.Pins.Add(new RalroVio.Controls.Pin("CLK", RalroVio.Controls.Pin.Types.BOOL, false, 0, 2, RalroVio.Controls.Pin.PinType.Input_W));
            db.Pins.Add(new RalroVio.Controls.Pin("CLR", RalroVio.Controls.Pin.Types.BOOL, false, 5, 2));
            // DB is marked as required, but AnalyzePinAndFillCfgBuffer checks its structure only
            // when it is connected.
            db.GetPin("DB").HaveToConnect = true;

            // Trace for X1: after the constructor, byte 35 holds 0x14 (trigger type 0x10 plus the
            // pointer-off bit 0x04). UDINT adds size code 1 and the unsigned bit 0x40, giving
            // 0x55. Because bit 0x04 is set, the X1 pin becomes a plain UDINT.
            db.XType1 = RalroVio.Controls.Pin.Types.UDINT;
            db.XType2 = RalroVio.Controls.Pin.Types.UDINT;
            db.XType3 = RalroVio.Controls.Pin.Types.UDINT;
            db.XType4 = RalroVio.Controls.Pin.Types.UDINT;
            db.XType5 = RalroVio.Controls.Pin.Types.UDINT;

            db.BlockShape = RalroVio.Controls.Drawable.BlockShapes.DataLogger;
            db.Name = "DataLogger?";
            db.ImageResource = "IMG_DATALOGGER";
            db.Identifier = 123;
            // ExternalClock sets bit 0x01 of byte 8 and shows CLK. ExternalTimeStamp clears bit
            // 0x02 and shows T. Byte 8 starts at zero, so the other mode flags keep their zero-bit
            // defaults.
            db.ExternalClock = true;
            db.ExternalTimeStamp = true;
            return db;
        }
        #region BLOCK_SUBIDS

        /// <summary>
        /// Sub-codes placed in the HMIID of each child node in GenerateHMINode, so that the three
        /// nodes of one block differ. The group node itself uses sub-code 0.
        /// </summary>
        public enum DATALOGGER_SUBIDS
        {
            CODE_DATA = 1,
            CODE_WORKBUFFER = 2,
            CODE_CLEAR=3,
        }
        #endregion


        #region EXPORT_IMPORT_RUNTIME_FUNCTIONS

        /// <summary>
        /// Builds one HMI group for this block, keyed by the PLC and block unique IDs, with three
        /// children: the raw DB buffer, six bytes of the backup working buffer and a digital node
        /// for the CLR input. Each child repeats the PLC and block codes and differs only in its
        /// sub-code from DATALOGGER_SUBIDS.
        /// </summary>
        public override  HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            HMINodeGroup nodes = new HMINodeGroup(this.Name);
 
            HMINode.HMIID_SetPLCCode(ref nodes.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref nodes.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref nodes.HMIID, 0);
            nodes.Category = HMI.Categories.DATAOGGER_NODE;
            nodes.Syncronize = true;

            HMIBufferNode dataNode = new HMIBufferNode();
 
            HMINode.HMIID_SetPLCCode(ref dataNode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref dataNode.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref dataNode.HMIID, (int)DataLoggerBlock.DATALOGGER_SUBIDS.CODE_DATA);
            dataNode.Export = true;
            dataNode.Name = "Data";
            // Length and address are read from the DB pin at export time, so resizing the
            // connected array changes this node with no further edits.
            dataNode.Len = GetPin("DB").ByteLen;
            dataNode.AccessRights = HMI.AccessRights.READABLE;
            dataNode.Remark = "";
            dataNode.SamplingTime = 10000;
            dataNode.Code = plc.Code;
            dataNode.Type = RalroVio.Controls.Pin.Types.BINARY;
            dataNode.CanonicalType = dataNode.Type;
            dataNode.Address = GetPin("DB").AbsoluteAddress;
            nodes.AddNode(dataNode);

            dataNode = new HMIBufferNode();
            HMINode.HMIID_SetPLCCode(ref dataNode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref dataNode.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref dataNode.HMIID, (int)DataLoggerBlock.DATALOGGER_SUBIDS.CODE_WORKBUFFER);
            dataNode.Export = true;
            dataNode.Name = "BKWorkbuffer";
            // The 6 bytes start 2 bytes into the backup working buffer. This covers the addresses
            // 2 and 6 used by the Samples and Index properties.
            dataNode.Len = 6;
            dataNode.AccessRights = HMI.AccessRights.READABLE;
            dataNode.Remark = "";
            dataNode.SamplingTime = 10000;
            dataNode.Code = plc.Code;
            dataNode.Type = RalroVio.Controls.Pin.Types.BINARY;
            dataNode.CanonicalType = dataNode.Type;
            dataNode.Address = PrimitiveModule.BackupWorkingBufferAddress + 2;
            nodes.AddNode(dataNode);
            
            //Clear
            RalroVio.Controls.Pin pinClear = this.GetPin("CLR");
            // Sub-code CODE_CLEAR. This node gets READBOTH access, while the two buffer nodes
            // above are only READABLE.
            HMIDigitalNode dig_clear = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode(ref dig_clear.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref dig_clear.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref dig_clear.HMIID, (int)DataLoggerBlock.DATALOGGER_SUBIDS.CODE_CLEAR);
            dig_clear.Export = true;
            dig_clear.Name = "Clear";
            dig_clear.AccessRights = HMI.AccessRights.READBOTH;
            dig_clear.Remark = this.Remark;
            dig_clear.SamplingTime = 10000;
            dig_clear.Code = plc.Code;
            dig_clear.DisplayString = dig_clear.Name;
            // ON and OFF are assigned after FillDigitalNode, so these are the labels the node
            // keeps whatever that call set.
            this.FillDigitalNode(ref dig_clear, ref pinClear);
            dig_clear.OneText = "ON";
            dig_clear.ZeroText = "OFF";
            nodes.AddNode(dig_clear);

            // The XAML comes from the DATALOGGER object type parametrized with the block remark,
            // the same remark that labels the Clear node.
            nodes.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.DATALOGGER, this.Remark);

            return nodes;
        }
        #endregion
        #region DATA_CODE_MANAGEMENT

        /// <summary>
        /// Size of the configuration buffer: 67 bytes, indexes 0 to 66. Byte 8 holds the mode flags
        /// and byte 9 the variable count. Bytes 16 to 18 hold the clock address and 19 the clock
        /// mask, 20 to 22 the clear address and 23 the clear mask, 24 to 26 the timestamp address,
        /// 27 to 29 the DB address, and 30 to 31 the array length. Five seven-byte channel slots
        /// start at 32, each with three address bytes, a flags byte, a mask byte and a two-byte
        /// trigger value, so X5 ends at 66.
        /// </summary>
        protected int CONFIG_BUFFER=64+3;


        /// <summary>
        /// Only the visibility of pin E backs this flag; no configuration byte is read or written.
        /// </summary>
        public bool Enable
        {
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }
        /// <summary>
        /// Bit 0x01 of byte 8 set means an external clock. The setter also shows CLK when true and
        /// hides it when false, so the pins must already exist.
        /// </summary>
        public bool ExternalClock
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x01) != 0); }
            set
            {
                GetPin("CLK").Hide = !value;
                // 0xFF-0x01 is the mask 0xFE, which clears only bit 0 and keeps the other seven
                // flags. The flag setters below use the same pattern.
                if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x01; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF-0x01);
            }
        }

        /// <summary>
        /// Inverted bit: 0x02 clear means an external timestamp, so a zeroed buffer reads as true.
        /// The T pin is shown or hidden to match, and AnalyzePinAndFillCfgBuffer writes the T
        /// address only when this is true.
        /// </summary>
        public bool ExternalTimeStamp
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x02) == 0); }
            set
            {
                GetPin("T").Hide = !value;
                if (!value) PrimitiveModule.ConfigurationBuffer[8] |= 0x02; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x02);
            }
        }

        /// <summary>
        /// Inverted bit 0x04 of byte 8, so clear means true. AnalyzePinAndFillCfgBuffer sets this
        /// to true, clearing the bit, in every run that gets past its PLC check.
        /// </summary>
        public bool MemoryT
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x04) == 0); }
            set
            {
                if (!value) PrimitiveModule.ConfigurationBuffer[8] |= 0x04; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x04);
            }
        }
        /// <summary>
        /// Inverted bit 0x08: clear means true. Setting false sets the bit and makes pin T an INT;
        /// setting true makes it TIMEX again. CreateCompatibleStruct reads this flag to type the
        /// TimeStamp field, so the pin and the expected structure stay in step.
        /// </summary>
        public bool TisDateTime
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x08) == 0); }
            set
            {
                if (!value) PrimitiveModule.ConfigurationBuffer[8] |= 0x08; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x08);
                if (!value) GetPin("T").Type = RalroVio.Controls.Pin.Types.INT; else GetPin("T").Type = RalroVio.Controls.Pin.Types.TIMEX;
            }
        }

        /// <summary>
        /// Bits 0x10 to 0x80 of byte 8 are plain flags, where set means true. They start false
        /// because byte 8 is zero after construction.
        /// </summary>
        public bool NoTrigger
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x10) != 0); }
            set
            {
                if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x10; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x10);
            }
        }

        public bool SpecialRecords
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x20) != 0); }
            set
            {
                if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x20; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x20);
            }
        }

        public bool StartTrigger
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x40) != 0); }
            set
            {
                if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x40; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x40);
            }
        }

        public bool OneShootArray
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x80) != 0); }
            set
            {
                if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x80; else PrimitiveModule.ConfigurationBuffer[8] &= (0xFF - 0x80);
            }
        }

        /// <summary>
        /// Decodes a channel's flags byte. Bits 0 and 1 give the size code and bit 0x40 marks
        /// unsigned. Code 0 means INT or UINT, 1 DINT or UDINT, 2 SINT or USINT, and 3 BOOL
        /// whatever bit 0x40 says. For example, 0x55 has code 1 and bit 0x40 set, so it reads as
        /// UDINT.
        /// </summary>
        public RalroVio.Controls.Pin.Types GetXType(int offset)
        {
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x03) == 0)
            {
                if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x40) != 0) return (RalroVio.Controls.Pin.Types.UINT);
                return (RalroVio.Controls.Pin.Types.INT);
            }
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x03) == 1)
            {
                if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x40) != 0) return (RalroVio.Controls.Pin.Types.UDINT);
                return (RalroVio.Controls.Pin.Types.DINT);
            }
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x03) == 2)
            {
                if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x40) != 0) return (RalroVio.Controls.Pin.Types.USINT);
                return (RalroVio.Controls.Pin.Types.SINT);
            }
            return (RalroVio.Controls.Pin.Types.BOOL);
        }
        /// <summary>
        /// Writes the encoding that GetXType reads and keeps bits 2 to 5 and 7 (pointer, trigger
        /// and trigger type) through the mask 0xFF-0x43 = 0xBC. A type outside the seven listed
        /// leaves the byte unchanged. For example, 0x34 set to DINT becomes 0x01 | 0x34 = 0x35.
        /// </summary>
        public void SetXType(int offset, RalroVio.Controls.Pin.Types value)
        {
            if (value == RalroVio.Controls.Pin.Types.INT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x00 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.UINT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x40 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.DINT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.UDINT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x41 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.SINT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x02 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.USINT) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x42 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
            if (value == RalroVio.Controls.Pin.Types.BOOL) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x03 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x43)));
        }
        /// <summary>
        /// Maps a zero-based channel index to its type. 0 to 3 give XType1 to XType4; any other
        /// value, including a negative one, falls through to XType5.
        /// </summary>
        public RalroVio.Controls.Pin.Types XType(int index)
        {
            if (index == 0) return XType1;
            else
                if (index == 1) return XType2;
                else
                    if (index == 2) return XType3;
                    else
                        if (index == 3) return XType4;
                        else
                            return XType5;
        }
        /// <summary>
        /// Channel 1 uses the flags byte at offset 35; channels 2 to 5 follow seven bytes apart at
        /// 42, 49, 56 and 63.
        /// </summary>
        public RalroVio.Controls.Pin.Types XType1
        {
            get
            {
                int offset = 35;
                return GetXType(offset);
            }
            set
            {
                int offset = 35;
                SetXType(offset, value);
                // The pointer flag is read here, after the type is written, and nowhere else.
                // PointerN must therefore be set before XTypeN for the pin to get a pointer type,
                // and a later PointerN change leaves the pin type as it was. A pointer channel's
                // pin becomes UDINT_PTR for BOOL and UINT_PTR for every other type.
                if (GetPointer(offset))
                {
                    if (value == RalroVio.Controls.Pin.Types.BOOL) GetPin("X1").Type = RalroVio.Controls.Pin.Types.UDINT_PTR; else GetPin("X1").Type = RalroVio.Controls.Pin.Types.UINT_PTR;
                }
                else
                {
                    GetPin("X1").Type = value;
                }
            }
        }
        public RalroVio.Controls.Pin.Types XType2
        {
            get
            {
                int offset = 42;
                return GetXType(offset);
            }
            set
            {
                int offset = 42;
                SetXType(offset, value);
                if (GetPointer(offset))
                {
                    if (value == RalroVio.Controls.Pin.Types.BOOL) GetPin("X2").Type = RalroVio.Controls.Pin.Types.UDINT_PTR; else GetPin("X2").Type = RalroVio.Controls.Pin.Types.UINT_PTR;
                }
                else
                {
                    GetPin("X2").Type = value;
                }
            }
        }
        public RalroVio.Controls.Pin.Types XType3
        {
            get
            {
                int offset = 49;
                return GetXType(offset);
            }
            set
            {
                int offset = 49;
                SetXType(offset, value);
                if (GetPointer(offset))
                {
                    if (value == RalroVio.Controls.Pin.Types.BOOL) GetPin("X3").Type = RalroVio.Controls.Pin.Types.UDINT_PTR; else GetPin("X3").Type = RalroVio.Controls.Pin.Types.UINT_PTR;
                }
                else
                {
                    GetPin("X3").Type = value;
                }
            }
        }
        public RalroVio.Controls.Pin.Types XType4
        {
            get
            {
                int offset = 56;
                return GetXType(offset);
            }
            set
            {
                int offset = 56;
                SetXType(offset, value);
                if (GetPointer(offset))
                {
                    if (value == RalroVio.Controls.Pin.Types.BOOL) GetPin("X4").Type = RalroVio.Controls.Pin.Types.UDINT_PTR; else GetPin("X4").Type = RalroVio.Controls.Pin.Types.UINT_PTR;
                }
                else
                {
                    GetPin("X4").Type = value;
                }
            }
        }
        public RalroVio.Controls.Pin.Types XType5
        {
            get
            {
                int offset = 63;
                return GetXType(offset);
            }
            set
            {
                int offset = 63;
                SetXType(offset, value);
                if (GetPointer(offset))
                {
                    if (value == RalroVio.Controls.Pin.Types.BOOL) GetPin("X5").Type = RalroVio.Controls.Pin.Types.UDINT_PTR; else GetPin("X5").Type = RalroVio.Controls.Pin.Types.UINT_PTR;
                }
                else
                {
                    GetPin("X5").Type = value;
                }
            }
        }

        /// <summary>
        /// Trigger mode codes, stored in bits 4 and 5 of each channel's flags byte as 0x10, 0x20
        /// and 0x30.
        /// </summary>
        public enum TriggerTypes
        {
            TRG_01,
            TRG_10,
            TRG_BOTH
        }
        /// <summary>
        /// Bits 0x30 of the flags byte pick the mode: 0x10 is TRG_01, 0x20 TRG_10 and 0x30
        /// TRG_BOTH. A byte with both bits clear, such as a freshly zeroed buffer, also reads as
        /// TRG_BOTH.
        /// </summary>
        public TriggerTypes GetTriggerType(int offset)
        {
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x30) == 0x10) return (TriggerTypes.TRG_01);
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x30) == 0x20) return (TriggerTypes.TRG_10);
            if ((PrimitiveModule.ConfigurationBuffer[offset] & 0x30) == 0x30) return (TriggerTypes.TRG_BOTH);
            return (TriggerTypes.TRG_BOTH);
        }
        /// <summary>
        /// Replaces bits 4 and 5 through the mask 0xCF and leaves the type, pointer and trigger
        /// bits alone. For example, 0x55 set to TRG_10 becomes 0x20 | 0x45 = 0x65.
        /// </summary>
        public void SetTriggerType(int offset, TriggerTypes value)
        {
            if (value == TriggerTypes.TRG_01) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x10 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x30)));
            if (value == TriggerTypes.TRG_10) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x20 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x30)));
            if (value == TriggerTypes.TRG_BOTH) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x30 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x30)));
        }

        /// <summary>
        /// The trigger type shares the channel flags byte (35, 42, 49, 56, 63) with XType, Trigger
        /// and Pointer, so each setter must touch only its own bits.
        /// </summary>
        public TriggerTypes TriggerType1
        {
            get
            {
                int offset = 35;
                return GetTriggerType(offset);
            }
            set
            {
                int offset = 35;
                SetTriggerType(offset, value);
            }
        }
        public TriggerTypes TriggerType2
        {
            get
            {
                int offset = 42;
                return GetTriggerType(offset);
            }
            set
            {
                int offset = 42;
                SetTriggerType(offset, value);
            }
        }
        public TriggerTypes TriggerType3
        {
            get
            {
                int offset = 49;
                return GetTriggerType(offset);
            }
            set
            {
                int offset = 49;
                SetTriggerType(offset, value);
            }
        }
        public TriggerTypes TriggerType4
        {
            get
            {
                int offset = 56;
                return GetTriggerType(offset);
            }
            set
            {
                int offset = 56;
                SetTriggerType(offset, value);
            }
        }
        public TriggerTypes TriggerType5
        {
            get
            {
                int offset = 63;
                return GetTriggerType(offset);
            }
            set
            {
                int offset = 63;
                SetTriggerType(offset, value);
            }
        }
        /// <summary>
        /// Reads the bytes at offset and offset+1 as a UInt16 in BitConverter's byte order;
        /// ToUInt16 does not read the third array element.
        /// </summary>
        public UInt16 GetTriggerValue(int offset)
        {
            return BitConverter.ToUInt16(new byte[] { PrimitiveModule.ConfigurationBuffer[offset], PrimitiveModule.ConfigurationBuffer[offset + 1], 0 }, 0);
        }
        /// <summary>
        /// Stores both bytes of the value. Trigger values sit at 37, 44, 51, 58 and 65, right after
        /// each channel's mask byte. On a little-endian host the value 10 is stored as 0x0A then
        /// 0x00.
        /// </summary>
        public void SetTriggerValue(int offset, UInt16 value)
        {
            byte[] cbuffer;
            cbuffer = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
        }
        public UInt16 TriggerValue1
        {
            get
            {
                int offset = 37;
                return GetTriggerValue(offset);
            }
            set
            {
                int offset = 37;
                SetTriggerValue(offset, value);
            }
        }
        public UInt16 TriggerValue2
        {
            get
            {
                int offset = 44;
                return GetTriggerValue(offset);
            }
            set
            {
                int offset = 44;
                SetTriggerValue(offset, value);
            }
        }
        public UInt16 TriggerValue3
        {
            get
            {
                int offset = 51;
                return GetTriggerValue(offset);
            }
            set
            {
                int offset = 51;
                SetTriggerValue(offset, value);
            }
        }
        public UInt16 TriggerValue4
        {
            get
            {
                int offset = 58;
                return GetTriggerValue(offset);
            }
            set
            {
                int offset = 58;
                SetTriggerValue(offset, value);
            }
        }
        public UInt16 TriggerValue5
        {
            get
            {
                int offset = 65;
                return GetTriggerValue(offset);
            }
            set
            {
                int offset = 65;
                SetTriggerValue(offset, value);
            }
        }

        /// <summary>
        /// Bit 0x08 of the channel flags byte; set means the trigger is on. The setter rewrites
        /// only that bit.
        /// </summary>
        public bool GetTrigger(int offset)
        {
            return ((PrimitiveModule.ConfigurationBuffer[offset] & 0x08) == 0x08);
        }
        public void SetTrigger(int offset, bool value)
        {
            if (value) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x08 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x08)));
            else PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x00 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x08)));
        }

        public bool Trigger1
        {
            get
            {
                int offset = 35;
                return GetTrigger(offset);
            }
            set
            {
                int offset = 35;
                SetTrigger(offset, value);
            }
        }
        public bool Trigger2
        {
            get
            {
                int offset = 42;
                return GetTrigger(offset);
            }
            set
            {
                int offset = 42;
                SetTrigger(offset, value);
            }
        }
        public bool Trigger3
        {
            get
            {
                int offset = 49;
                return GetTrigger(offset);
            }
            set
            {
                int offset = 49;
                SetTrigger(offset, value);
            }
        }
        public bool Trigger4
        {
            get
            {
                int offset = 56;
                return GetTrigger(offset);
            }
            set
            {
                int offset = 56;
                SetTrigger(offset, value);
            }
        }
        public bool Trigger5
        {
            get
            {
                int offset = 63;
                return GetTrigger(offset);
            }
            set
            {
                int offset = 63;
                SetTrigger(offset, value);
            }
        }

        /// <summary>
        /// Inverted bit 0x04: clear means the channel is a pointer. The constructor sets every
        /// PointerN to false, which sets the bit, so channels start as plain values.
        /// </summary>
        public bool GetPointer(int offset)
        {
            return !((PrimitiveModule.ConfigurationBuffer[offset] & 0x04) == 0x04);
        }
        public void SetPointer(int offset, bool value)
        {
            if (!value) PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x04 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x04)));
            else PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x00 | (PrimitiveModule.ConfigurationBuffer[offset] & (0xFF - 0x04)));
        }

        /// <summary>
        /// Setting PointerN does not retype its X pin; the XTypeN setter does that when it runs
        /// afterwards.
        /// </summary>
        public bool Pointer1
        {
            get
            {
                int offset = 35;
                return GetPointer(offset);
            }
            set
            {
                int offset = 35;
                SetPointer(offset, value);
            }
        }
        public bool Pointer2
        {
            get
            {
                int offset = 42;
                return GetPointer(offset);
            }
            set
            {
                int offset = 42;
                SetPointer(offset, value);
            }
        }
        public bool Pointer3
        {
            get
            {
                int offset = 49;
                return GetPointer(offset);
            }
            set
            {
                int offset = 49;
                SetPointer(offset, value);
            }
        }
        public bool Pointer4
        {
            get
            {
                int offset = 56;
                return GetPointer(offset);
            }
            set
            {
                int offset = 56;
                SetPointer(offset, value);
            }
        }
        public bool Pointer5
        {
            get
            {
                int offset = 63;
                return GetPointer(offset);
            }
            set
            {
                int offset = 63;
                SetPointer(offset, value);
            }
        }

        /// <summary>
        /// Write-only. Stores the first three bytes of BitConverter.GetBytes at 32 to 34. On a
        /// little-endian host these are the low 24 bits, so the top byte is dropped and 0x01234567
        /// is stored as 0x234567.
        /// </summary>
        public int AddressX1
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;

                offset = 32;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        /// <summary>
        /// Write-only. Stores a one-bit mask built from the pin's bit number; for example, bit 3
        /// gives 0x08. Bit numbers 8 to 31 shift past the byte, and the cast leaves 0.
        /// </summary>
        public byte MaskX1
        {
            set
            {
                int offset; byte value8bit = value;

                offset = 36;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }

        /// <summary>
        /// Same encoding as AddressX1 for channel 2, at 39 to 41. Channels 3 to 5 follow seven
        /// bytes apart, each with its mask byte right after its flags byte.
        /// </summary>
        public int AddressX2
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;

                offset = 39;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskX2
        {
            set
            {
                int offset; byte value8bit = value;

                offset = 43;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }

        public int AddressX3
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;

                offset = 46;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskX3
        {
            set
            {
                int offset; byte value8bit = value;

                offset = 50;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }

        public int AddressX4
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;
                offset = 53;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskX4
        {
            set
            {
                int offset; byte value8bit = value;
                offset = 57;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }

        public int AddressX5
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;
                offset = 60;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskX5
        {
            set
            {
                int offset; byte value8bit = value;
                offset = 64;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }
        /// <summary>
        /// The only address with a getter. It rebuilds the value from bytes 27 to 29 with a zero
        /// top byte, so it returns what the setter stored, cut to 24 bits and never negative.
        /// </summary>
        public int AddressY
        {
            get
            {
                byte[] cbuffer = new byte[4];
                int offset; offset = 27;
                cbuffer[0] = PrimitiveModule.ConfigurationBuffer[offset];
                cbuffer[1] = PrimitiveModule.ConfigurationBuffer[offset + 1];
                cbuffer[2] = PrimitiveModule.ConfigurationBuffer[offset + 2];
                cbuffer[3] = 0x00;
                return BitConverter.ToInt32(cbuffer, 0);
            }
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;

                offset = 27;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }

        /// <summary>
        /// The clock, clear and timestamp addresses use the same three-byte layout at 16, 20 and
        /// 24. The clock and clear addresses are each followed by a one-byte mask; T has no mask.
        /// </summary>
        public int AddressClock
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;
                offset = 16;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskClock
        {
            set
            {
                int offset; byte value8bit = value;
                offset = 19;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }
        public int AddressClear
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;
                offset = 20;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }
        public byte MaskClear
        {
            set
            {
                int offset; byte value8bit = value;
                offset = 23;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)(0x01 << value8bit);
            }
        }
        public int AddressT
        {
            set
            {
                byte[] cbuffer; int offset; int value32bit = value;
                offset = 24;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = cbuffer[2];
            }
        }

        /// <summary>
        /// Two bytes at 30 and 31. The setter keeps the low 16 bits and the getter pads with zeros,
        /// so a length of 70000 (0x11170) reads back as 4464 (0x1170).
        /// </summary>
        public int ArrayLen
        {
            get
            {
                byte[] cbuffer = new byte[4];
                int offset; offset = 30;
                cbuffer[0] = PrimitiveModule.ConfigurationBuffer[offset];
                cbuffer[1] = PrimitiveModule.ConfigurationBuffer[offset + 1];
                cbuffer[2] = 0;
                cbuffer[3] = 0;
                return BitConverter.ToInt32(cbuffer, 0);
            }
            set
            {
                byte[] cbuffer; int offset; int value32bit = value; 
                offset = 30;
                cbuffer = BitConverter.GetBytes(value32bit);
                PrimitiveModule.ConfigurationBuffer[offset] = cbuffer[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = cbuffer[1];
            }
        }

        /// <summary>
        /// One byte at offset 9, so only values 0 to 255 survive a set; 300 would read back as 44.
        /// </summary>
        public UInt16 VarCount
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[9];
            }
            set
            {
                int offset; int rotate = value;
                offset = 9;
                PrimitiveModule.ConfigurationBuffer[offset] = (byte)rotate;
            }
        }

        /*Costructor*/
        public DataLoggerBlock()
        {
            // A fresh zeroed buffer is allocated before any setter runs, because every property
            // below indexes into it. Settings whose setters look up pins are left to
            // CreateForLibrary.
            this.PrimitiveModule.ISC = 21;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            // After these three groups, each channel flags byte is 0x14 (trigger type 0x10 plus
            // the pointer-off bit 0x04), and trigger value 10 sits in the two bytes after each
            // mask.
            TriggerType1 = DataLoggerBlock.TriggerTypes.TRG_01;
            TriggerType2 = DataLoggerBlock.TriggerTypes.TRG_01;
            TriggerType3 = DataLoggerBlock.TriggerTypes.TRG_01;
            TriggerType4 = DataLoggerBlock.TriggerTypes.TRG_01;
            TriggerType5 = DataLoggerBlock.TriggerTypes.TRG_01;
            TriggerValue1 = 10;
            TriggerValue2 = 10;
            TriggerValue3 = 10;
            TriggerValue4 = 10;
            TriggerValue5 = 10;
            Pointer1 = false;
            Pointer2 = false;
            Pointer3 = false;
            Pointer4 = false;
            Pointer5 = false;
            VarCount = 5;
            Mask = 0x00;
            MaskAddress = 0x00000000;
            Cycles = 0x00;
            QuantumTime = 0x00;
            StackSegment= 0x00;
            TimeToRun = 300;

            Help1 = "intro_datalogger.htm";
            Help2 = "configuration_datalogger.htm";
            Help3 = "";
        }


        /// <summary>
        /// Fills the address and mask bytes from the current pin layout. Without a PLC it returns
        /// before writing anything. A DB structure mismatch is reported through App.AddError, but
        /// the remaining writes still happen.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            RalroVio.Controls.Pin pin_db = GetPin("DB");

            PLC plc = this.GetPLC();
            if (plc == null) return;

            Project project = plc.Project;
            
            // Only a connected DB pin is checked: the project structure it names must equal the
            // record layout from CreateCompatibleStruct.
            if (pin_db.Connected)
            {
                StructType structure = project.GetStructure(pin_db.StructureName);
                if (!CreateCompatibleStruct().IsEqual(structure))
                {
                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_MISMATCHSTRUCTURE"), structure.Name)
                                          , string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }

            // Addresses and masks are written for all five channels, hidden or not, so each
            // channel slot holds its pin's current address.
            AddressX1 = GetPin("X1").AbsoluteAddress;
            AddressX2 = GetPin("X2").AbsoluteAddress;
            AddressX3 = GetPin("X3").AbsoluteAddress;
            AddressX4 = GetPin("X4").AbsoluteAddress;
            AddressX5 = GetPin("X5").AbsoluteAddress;
            MaskX1 = GetPin("X1").Bit;
            MaskX2 = GetPin("X2").Bit;
            MaskX3 = GetPin("X3").Bit;
            MaskX4 = GetPin("X4").Bit;
            MaskX5 = GetPin("X5").Bit;

            AddressY = GetPin("DB").AbsoluteAddress;
            // The DB pin's Len is stored through ArrayLen, so only its low 16 bits reach the
            // buffer.
            ArrayLen = GetPin("DB").Len;

            AddressClock = GetPin("CLK").AbsoluteAddress;
            MaskClock = GetPin("CLK").Bit;

            AddressClear = GetPin("CLR").AbsoluteAddress;
            MaskClear = GetPin("CLR").Bit;

            // MemoryT is forced to true here, clearing bit 0x04 of byte 8, whatever value was set
            // earlier.
            MemoryT = true;
            // When the timestamp is internal, the T address is not rewritten, and bytes 24 to 26
            // keep their earlier contents.
            if (ExternalTimeStamp)
            {
                AddressT = GetPin("T").AbsoluteAddress;
            }
        }
        /// <summary>
        /// Builds the record layout the DB array must match: a SINT Type field, then a TimeStamp
        /// field, then one field per visible X pin in order. Each X field is typed by the
        /// configured XTypeN rather than the pin's own type, so pointer channels still use their
        /// value type. For example, with TisDateTime true and X4 and X5 hidden, it yields Type,
        /// TimeStamp as TIMEX, X1, X2 and X3.
        /// </summary>
        public StructType CreateCompatibleStruct()
        {
            StructType stru = new StructType();

            stru.AddAtom("Type", "", RalroVio.Controls.Pin.Types.SINT);
            // TisDateTime false gives an INT timestamp, which matches the INT type its setter
            // gives pin T.
            if (!TisDateTime)
            {
                stru.AddAtom("TimeStamp", "", RalroVio.Controls.Pin.Types.INT);
            }
            else
            {
                stru.AddAtom("TimeStamp", "", RalroVio.Controls.Pin.Types.TIMEX);
            }
            if (!GetPin("X1").Hide)
            {
                stru.AddAtom("X1", "", XType1);
            }
            if (!GetPin("X2").Hide)
            {
                stru.AddAtom("X2", "", XType2);
            }
            if (!GetPin("X3").Hide)
            {
                stru.AddAtom("X3", "", XType3);
            }
            if (!GetPin("X4").Hide)
            {
                stru.AddAtom("X4", "", XType4);
            }
            if (!GetPin("X5").Hide)
            {
                stru.AddAtom("X5", "", XType5);
            }
            return stru;
        }

        #endregion
    }
}
