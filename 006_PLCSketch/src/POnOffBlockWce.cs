/*
 * Configures an on/off time-band block of a PLC sketch. Its settings are bit fields and 4-byte
 * addresses in an 80-byte configuration buffer. The schedule is kept in a separate setpoint
 * buffer: 32 bytes for one day, or 284 bytes for a week plus festivity and holiday dates. Setters
 * such as TotalBands, MultiBOutput and Daily update those bits, show or hide output pins, reshape
 * the block and resize the setpoint buffer, so each change leaves pins, shape and buffers in step.
 * The two Parse methods convert between that buffer and an OnOffProgram. CreateForLibrary builds a
 * default block, AnalyzePinAndFillCfgBuffer copies pin bindings into the configuration, and the
 * panel and HMI generators publish the same buffer offsets as editable nodes.
 */
using System;
using System.Text;
using System.Collections;
using LorleLor.Serialization;
using System.Resources;
using System.Windows.Forms;
using SelriVo.Icons;
using RalroVio;
using RalroVio.Controls;
using SelriVo.Designer;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta il power on block SW
    /// </summary>
    [FileVersion("CFG_V01")]
    public class POnOffBlockWce : CodeBlockWce
    {
        #region Variables Serializzabili
        /// <summary>
        /// Serialized copy of the row count. Reshape writes it from Rows and AfterDeserialize
        /// copies it back, so the two must be changed together.
        /// </summary>
        [BinSerializable(300)]
        public int VarRows;
        /// <summary>
        /// Colonne (variabile)
        /// </summary>
        [BinSerializable(301)]
        public int VarColumns;
        /// <summary>
        /// Abilitazione controllo sovrapposizione fasce
        /// </summary>
        [BinSerializable(302)]
        public bool CheckBandOverlapping;
        /// <summary>
        /// Lista dei nomi delle fasce
        /// </summary>
        [BinSerializable(303)]
        public string[] BandNames;
        /// <summary>
        /// Massimo numero di fasce disponibili
        /// </summary>
        [BinSerializable(304)]
        public int MaxBands;
        /// <summary>
        /// Massime festività gestite
        /// </summary>
        [BinSerializable(305)]
        public int MaxFestivities;
        /// <summary>
        /// Massime ferie gestite
        /// </summary>
        [BinSerializable(306)]
        public int MaxHolidays;
        #endregion

        #region AfterDeserialize
        /// <summary>
        /// Restores the geometry saved by Reshape: Columns and Rows are set from their serialized
        /// copies before the shape is rebuilt. For example, a block saved with three separate band
        /// outputs comes back with 5 rows.
        /// </summary>
        public override void AfterDeserialize()
        {
            Columns = VarColumns;
            Rows = VarRows;
            CreateCompatibleShape();
        }
        #endregion

        #region Buffer Info

        /// <summary>
        /// Size of the configuration buffer allocated by the constructor. The layout used below
        /// ends at byte 79, where the last of eight output masks sits. GenerateHMINode2 also reuses
        /// the value as the base sub code 80 for festivity groups.
        /// </summary>
        protected const int CONFIG_BUFFER = 80;
        /// <summary>
        /// Setpoint buffer size in daily mode: 8 bands of 4 bytes each, ordered start minute, start
        /// hour, stop minute, stop hour.
        /// </summary>
        protected const int SETPOINTS_BUFFER_DAILY = 32;
        /// <summary>
        /// Setpoint buffer size in weekly mode. Bytes 0..223 hold band times (7 days x 8 bands x
        /// 4), byte 224 holds the day-enable mask, bytes 226..255 hold 15 two-byte festivity dates,
        /// and bytes 256..283 hold 7 four-byte holiday intervals.
        /// </summary>
        protected const int SETPOINTS_BUFFER_YEAR = 284;

        /// <summary>
        /// Sub codes that identify the block's panel and HMI variables. All values stay below 256
        /// because the IDs are filled with byte casts.
        /// </summary>
        public enum PONOFF_SUBIDS
        {
            CODE_Y = 1,
            CODE_MONDAY,
            CODE_TUESDAY,
            CODE_WENESDAY,
            CODE_THURSDAY,
            CODE_FRIDAY,
            CODE_SATURDAY,
            CODE_SUNDAY,
            /// <summary>
            /// CODE_DAY_STATES is 9 and names the DayStatus byte node. The seven per-day state
            /// codes follow at 10..16, in the same Monday-first order as the day name arrays.
            /// </summary>
            CODE_DAY_STATES,
            CODE_MONDAY_STATE,
            CODE_TUESDAY_STATE,
            CODE_WENESDAY_STATE,
            CODE_THURSDAY_STATE,
            CODE_FRIDAY_STATE,
            CODE_SATURDAY_STATE,
            CODE_SUNDAY_STATE,
            /// <summary>
            /// CODE_HOLIDAY is 17, CODE_FESTIVITY is 18 and CODE_ALL is 19; GenerateHMINode1 uses
            /// them for its holiday, festivity and program buffer nodes.
            /// </summary>
            CODE_HOLIDAY,
            CODE_FESTIVITY,
            CODE_ALL,
            /// <summary>
            /// Start of four ranges of 56 codes each (7 days x 8 bands): start hour 20..75, stop
            /// hour 78..133, start minute 134..189 and stop minute 190..245. The last code of each
            /// range is 20 + 7 + 6*8 = 75 above its base minus nothing, so the ranges do not
            /// overlap.
            /// </summary>
            CODE_F1_MON_HH_START,
            CODE_F1_MON_HH_STOP = 78,
            CODE_F1_MON_MM_START = 134,
            CODE_F1_MON_MM_STOP = 190,
            /// <summary>
            /// Base of the per-band output codes: CODE_Y1 + i for band i, so eight bands use
            /// 247..254.
            /// </summary>
            CODE_Y1 = 247
        }

        /// <summary>
        /// Returns true, so this block declares a variable work buffer whose length
        /// LenVariableWorkBuffer returns.
        /// </summary>
        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override int LenVariableWorkBuffer()
        {
            // Adds the configuration buffer size minus 4 to the base length; for example, a base
            // of 10 gives 10 + 80 - 4 = 86.
            return base.LenVariableWorkBuffer() + POnOffBlockWce.CONFIG_BUFFER - 4;
        }

        /// <summary>
        /// Returns true for the backup work buffer as well.
        /// </summary>
        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Number of bands, kept in the low nibble of configuration byte 20 (range 0..15). The
        /// setter also refreshes output pins, band names, shape and setpoint buffer, in that order.
        /// </summary>
        public int TotalBands
        {
            get { return PrimitiveModule.ConfigurationBuffer[20] & 0x0f; }
            set
            {
                // Values above MaxBands are ignored and nothing changes. Otherwise the value is
                // masked to 4 bits before it is stored.
                if (value > MaxBands)
                    return;
                // Clears only the band nibble, so the festivity count in bits 4..7 survives; for
                // example, 0x32 with value 5 becomes 0x35.
                PrimitiveModule.ConfigurationBuffer[20] &= 0xf0;
                PrimitiveModule.ConfigurationBuffer[20] |= (byte)(value & 0xf);
                // With separate outputs, pins Y1..Yvalue are shown and the rest up to MaxBands are
                // hidden; value 3 with MaxBands 8 shows Y1..Y3. The single Y pin is hidden. GetPin
                // is called for every Yn up to MaxBands, so all those pins must already exist.
                if (MultiBOutput)
                {
                    for (int i = 0; i < MaxBands; i++)
                    {
                        string pinname = "Y" + (i + 1).ToString();
                        if (value >= (i + 1))
                            GetPin(pinname).Hide = false;
                        else
                            GetPin(pinname).Hide = true;
                    }
                    GetPin("Y").Hide = true;
                }
                else
                {
                    // In single-output mode every band pin is hidden and Y is shown, whatever the
                    // band count.
                    for (int i = 0; i < MaxBands; i++)
                        GetPin("Y" + (i + 1).ToString()).Hide = true;
                    GetPin("Y").Hide = false;
                }

                // copia BandNames
                string[] target = new string[TotalBands];
                // The new name array is sized from the value just stored and first filled with
                // F1..Fn. Going from names [A,B] to 4 bands gives A,B,F3,F4; shrinking to 1 band
                // gives A.
                for (int i = 0; i < TotalBands; i++)
                    target[i] = "F" + (i + 1).ToString();
                // Only as many old names as fit are copied. If BandNames is null, the defaults
                // stay.
                if (BandNames != null)
                {
                    if (target.Length >= BandNames.Length)
                        Array.Copy(BandNames, target, BandNames.Length);
                    else
                        Array.Copy(BandNames, target, target.Length);
                }
                BandNames = target;

                // Reshape adapts the row count to the band pins. RebuildBuffers then keeps the
                // setpoint buffer at the size set by the current mode.
                Reshape();
                RebuildBuffers();
            }
        }
        /// <summary>
        /// Sets the linear block shape. With separate outputs it makes Rows equal to bands + 2, so
        /// 3 bands give 5 rows; in single-output mode Rows is left as it was. VarColumns and
        /// VarRows end up mirroring Columns and Rows, so AfterDeserialize can restore them.
        /// </summary>
        void Reshape()
        {
            BlockShape = RalroVio.Controls.Drawable.BlockShapes.Linear_on_top;
            VarColumns = 4;
            VarRows = 3;
            if (MultiBOutput)
                Rows = TotalBands + 2;
            VarColumns = Columns;
            VarRows = Rows;
            CreateCompatibleShape();
        }

        /// <summary>
        /// Festivity count in the high nibble of configuration byte 20. For example, byte 0x35
        /// reads as 3 festivities and 5 bands.
        /// </summary>
        public int TotalFestivities
        {
            get { return (PrimitiveModule.ConfigurationBuffer[20] & 0xf0) >> 4; }
            set
            {
                // Values above MaxFestivities are ignored. Otherwise the band nibble is kept and
                // the value is shifted into bits 4..7.
                if (value > MaxFestivities)
                    return;
                PrimitiveModule.ConfigurationBuffer[20] &= 0xf;
                PrimitiveModule.ConfigurationBuffer[20] |= (byte)((value & 0xf) << 4);
                // The setpoint buffer length depends only on Daily, so this call keeps the
                // buffer's size and contents.
                RebuildBuffers();
            }
        }

        /// <summary>
        /// Holiday count in bits 0..2 of configuration byte 21, so at most 7, which is the default
        /// MaxHolidays. The 0xf8 mask in the setter keeps the mode flags in bits 3..7.
        /// </summary>
        public int TotalHolidays
        {
            get { return PrimitiveModule.ConfigurationBuffer[21] & 0x7; }
            set
            {
                // Values above MaxHolidays are ignored. Larger values could not be stored in three
                // bits anyway; 8 would read back as 0.
                if (value > MaxHolidays)
                    return;
                PrimitiveModule.ConfigurationBuffer[21] &= 0xf8;
                PrimitiveModule.ConfigurationBuffer[21] |= (byte)(value & 0x7);
                RebuildBuffers();
            }
        }

        /// <summary>
        /// Reallocates DefaultSetpointBuffer to 32 bytes (daily) or 284 bytes (weekly). The old
        /// bytes that fit are copied and the rest are zero, so a null buffer becomes an all-zero
        /// one.
        /// </summary>
        void RebuildBuffers()
        {
            int bufferlen = Daily ? SETPOINTS_BUFFER_DAILY : SETPOINTS_BUFFER_YEAR;

            byte[] newbuffer = new byte[bufferlen];
            // Only indexes below both lengths are copied. Going weekly to daily keeps the first
            // day's 32 bytes of band times; going back leaves bytes 32..283 zero.
            if (PrimitiveModule.DefaultSetpointBuffer != null)
            {
                for (int i = 0; i < bufferlen; i++)
                    if (i < PrimitiveModule.DefaultSetpointBuffer.Length)
                        newbuffer[i] = PrimitiveModule.DefaultSetpointBuffer[i];
            }
            PrimitiveModule.DefaultSetpointBuffer = newbuffer;
        }

        /// <summary>
        /// Bit 4 (0x10) of configuration byte 21 chooses between one shared output Y and one output
        /// per band.
        /// </summary>
        public bool MultiBOutput
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[21] & 0x10) == 0x10); }
            set
            {
                // Unlike the TotalBands setter, this shows or hides all MaxBands band pins
                // whatever the band count. Reshape then adjusts the rows.
                if (value)
                {
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x10;
                    GetPin("Y").Hide = true;
                    for (int i = 0; i < MaxBands; i++)
                        GetPin("Y" + (i + 1).ToString()).Hide = false;
                }
                else
                {
                    // 0xef clears only bit 4 and keeps the other flags and the holiday count.
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xef;
                    GetPin("Y").Hide = false;
                    for (int i = 0; i < MaxBands; i++)
                        GetPin("Y" + (i + 1).ToString()).Hide = true;
                }
                Reshape();
            }
        }

        /// <summary>
        /// Bit 3 (0x08) of byte 21. When set, the block runs a single-day program with the 32-byte
        /// setpoint buffer; when clear, a weekly program with the 284-byte one. The setter also
        /// switches the block image and resizes the buffer through RebuildBuffers, which cuts off
        /// or zero-pads the existing data.
        /// </summary>
        public bool Daily
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[21] & 0x08) == 0x8); }
            set
            {
                if (value)
                {
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x08;
                    ImageResource = "IMG_PONOFFDAILY";
                    RebuildBuffers();
                }
                else
                {
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xf7;
                    ImageResource = "IMG_PONOFF";
                    RebuildBuffers();
                }
            }
        }

        /// <summary>
        /// Write-only flag in bit 6 (0x40) of byte 21. AnalyzePinAndFillCfgBuffer sets it from
        /// whether an output pin has the AND shape.
        /// </summary>
        public bool NegateY
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x40;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xBF;
            }
        }

        /// <summary>
        /// Write-only flag in bit 7 (0x80) of byte 21. 0x7F clears it without touching the other
        /// flags.
        /// </summary>
        public bool UseT1_T0
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x80;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0x7F;
            }
        }

        /// <summary>
        /// Write-only flag in bit 0 of configuration byte 22; the other bits of that byte are kept.
        /// </summary>
        public bool UseEInt
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[22] |= 0x01;
                else
                    PrimitiveModule.ConfigurationBuffer[22] &= (0xFE);
            }
        }

        /// <summary>
        /// Stores the address in configuration bytes 32..35, in the byte order BitConverter uses on
        /// the host (little-endian on common hardware). The offset takes SETPOINTS_BUFFER_DAILY
        /// only for its value 32.
        /// </summary>
        public int AddressTon
        {
            set
            {
                const int addressOffset = SETPOINTS_BUFFER_DAILY;
                byte[] addrBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 0] = addrBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 1] = addrBytes[1];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 2] = addrBytes[2];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 3] = addrBytes[3];
            }
        }

        /// <summary>
        /// Bytes 36..39, just after AddressTon, in the same byte order.
        /// </summary>
        public int AddressToff
        {
            set
            {
                const int addressOffset = 32 + 4;
                byte[] addrBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 0] = addrBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 1] = addrBytes[1];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 2] = addrBytes[2];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 3] = addrBytes[3];
            }
        }

        /// <summary>
        /// Bytes 24..27; MaskE follows at byte 28.
        /// </summary>
        public int AddressE
        {
            set
            {
                const int addressOffset = 32 - 8;
                byte[] addrBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 0] = addrBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 1] = addrBytes[1];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 2] = addrBytes[2];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 3] = addrBytes[3];
            }
        }

        /// <summary>
        /// Stores a one-hot mask of the given bit number in byte 28; bit 3 becomes 0x08. Bit 8
        /// gives 256, which the byte cast stores as 0.
        /// </summary>
        public byte MaskE
        {
            set { this.PrimitiveModule.ConfigurationBuffer[28] = (byte)(0x01 << value); }
        }

        /// <summary>
        /// Single-output address at bytes 40..43. SetAddressY(0, ...) writes the same bytes for
        /// band 1.
        /// </summary>
        public int AddressY
        {
            set
            {
                const int addressOffset = 32 + 8;
                byte[] addrBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 0] = addrBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 1] = addrBytes[1];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 2] = addrBytes[2];
                this.PrimitiveModule.ConfigurationBuffer[addressOffset + 3] = addrBytes[3];
            }
        }

        /// <summary>
        /// One-hot mask at byte 72, the same byte SetMaskY(0, ...) writes.
        /// </summary>
        public byte MaskY
        {
            set { this.PrimitiveModule.ConfigurationBuffer[72] = (byte)(0x01 << value); }
        }

        /// <summary>
        /// Band output addresses are 4 bytes apart starting at byte 40: index 0 uses 40..43 and
        /// index 7 uses 68..71, just before the masks at 72. The index is not checked. Indexes 8
        /// and 9 reach the mask bytes, and from 10 on the writes go past the 80-byte buffer and
        /// throw.
        /// </summary>
        public void SetAddressY(int index, int value)
        {
            int addressOffset = 32 + 8 + (index * 4);
            byte[] addrBytes = BitConverter.GetBytes(value);
            this.PrimitiveModule.ConfigurationBuffer[addressOffset + 0] = addrBytes[0];
            this.PrimitiveModule.ConfigurationBuffer[addressOffset + 1] = addrBytes[1];
            this.PrimitiveModule.ConfigurationBuffer[addressOffset + 2] = addrBytes[2];
            this.PrimitiveModule.ConfigurationBuffer[addressOffset + 3] = addrBytes[3];
        }

        /// <summary>
        /// One mask byte per band starting at byte 72, so index 7 writes byte 79, the last byte of
        /// the buffer. The value is shifted into a one-hot mask as in MaskE.
        /// </summary>
        public void SetMaskY(int index, byte value)
        {
            this.PrimitiveModule.ConfigurationBuffer[72 + index] = (byte)(0x01 << value);
        }
        #endregion

        #region Display
        /// <summary>
        /// Genera i nodi per il display
        /// </summary>
        /// <param name="plc"></param>
        /// <returns></returns>
        public override GroupNode GenerateNodeforDisplay(PLC plc)
        {
            // Builds the panel tree. The group has sub code 0 and is followed by output state
            // nodes, then the editable schedule, whose layout depends on Daily.
            GroupNode groupnode = new GroupNode();

            //----------------------
            if (Remark != "")
                groupnode.SetDisplayString(Remark, false);
            else
                groupnode.String = Name;

            // Each node's ID gets the PLC code, the block code and a sub code. Sub code 0 marks
            // the group; children use PONOFF_SUBIDS values or band and day indexes.
            BaseNode.Panel_SetPLCCode(ref groupnode.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref groupnode.ID, this.UniqueID);
            BaseNode.Panel_SetSubCode(ref groupnode.ID, 0);
            groupnode.Category = BaseNode.Categories.PONOFF_NODE;

            VariablesNode vnode;
            PanelVariable pvar;
            String pinname = "";

            Pin xpin;
            // Output state: one read-only On/Off node for Y, or one per configured band.
            if(!MultiBOutput)
            {
                vnode = new VariablesNode();
                pvar = new PanelVariable();
                vnode.Variables.Add(pvar);
                BaseNode.Panel_SetPLCCode(ref vnode.ID, plc.UniqueID);
                BaseNode.Panel_SetBlockCode(ref vnode.ID, this.UniqueID);
                pinname = "Y";
                BaseNode.Panel_SetSubCode(ref vnode.ID, (byte)PONOFF_SUBIDS.CODE_Y);
                vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
                vnode.Name = pinname;
                vnode.String = String.Format("Stato");
                vnode.Export = true;
                pvar.AccessRights = HMI.AccessRights.READABLE;
                pvar.Code = plc.Code;
                pvar.OneText = "On";
                pvar.ZeroText = "Off";
                pvar.RightAlign = true;

                xpin = GetPin(pinname);
                FillDigitalNode(ref pvar, ref xpin);
                // Right-aligns the value in a 24-character panel line: StartData is 24 minus the
                // length of the standard display string for the variable type.
                pvar.StartData = 24 - pvar.GetStandardEUDisplayString(pvar.Type).Length;
                groupnode.AddNode(vnode);
            }
            else
            {
                for(int i = 0; i < TotalBands; i++)
                {
                    vnode = new VariablesNode();
                    pvar = new PanelVariable();
                    vnode.Variables.Add(pvar);
                    BaseNode.Panel_SetPLCCode(ref vnode.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vnode.ID, this.UniqueID);
                    pinname = "Y";
                    vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
                    pinname = "Y" + (i + 1).ToString();
                    // Sub code 247 + i; band 3 (i = 2) gets 249. The enum keeps this range clear
                    // of the setpoint codes.
                    BaseNode.Panel_SetSubCode(ref vnode.ID, (byte)((byte)PONOFF_SUBIDS.CODE_Y1 + i));
                    vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
                    vnode.Name = pinname;
                    vnode.String = String.Format("Stato Fascia {0}", (i + 1).ToString());
                    vnode.Export = true;
                    pvar.AccessRights = HMI.AccessRights.READABLE;
                    pvar.Code = plc.Code;
                    pvar.OneText = "On";
                    pvar.ZeroText = "Off";
                    pvar.RightAlign = true;

                    xpin = GetPin(pinname);
                    FillDigitalNode(ref pvar, ref xpin);
                    pvar.StartData = 24 - pvar.GetStandardEUDisplayString(pvar.Type).Length;
                    groupnode.AddNode(vnode);
                }
            }

            // Day labels, plus the names and sub codes of the day-enable nodes, indexed by day
            // 0..6. The three arrays must stay aligned.
            String[] day_names = { "Lunedi", "Martedi", "Mercoledi", "Giovedi", "Venerdi", "Sabato", "Domenica" };
            String[] day_names_enabling = { "MonState", "TueState", "WenState", "ThuState", "FriState", "SatState", "SunState" };
            int[] day_codes_enabling = { (int)PONOFF_SUBIDS.CODE_MONDAY_STATE, (int)PONOFF_SUBIDS.CODE_TUESDAY_STATE, (int)PONOFF_SUBIDS.CODE_WENESDAY_STATE, (int)PONOFF_SUBIDS.CODE_THURSDAY_STATE, (int)PONOFF_SUBIDS.CODE_FRIDAY_STATE, (int)PONOFF_SUBIDS.CODE_SATURDAY_STATE, (int)PONOFF_SUBIDS.CODE_SUNDAY_STATE };

            // Programma giornaliero
            if (Daily)
            {
                // Daily program: one editable node per configured band with four byte variables.
                // Each node uses the block code shifted by PONOFF_SETPOINTS, and its sub code is
                // the band index.
                for (int b = 0; b < TotalBands; b++)
                {
                    vnode = new VariablesNode();
                    vnode.VariablesCompare = 1;
                    PanelVariable start_hh = new PanelVariable();
                    PanelVariable start_mm = new PanelVariable();
                    PanelVariable stop_hh = new PanelVariable();
                    PanelVariable stop_mm = new PanelVariable();
                    vnode.AccessLevel = 1;                                    // Vado in modifica con m001 user livello 1
                    vnode.Variables.Add(start_hh);
                    vnode.Variables.Add(start_mm);
                    vnode.Variables.Add(stop_hh);
                    vnode.Variables.Add(stop_mm);

                    // The label is padded to 24 characters and ':' is written at indexes 14 and
                    // 20. The hour fields are placed at 13 and 19 and the minute fields at 16 and
                    // 22.
                    StringBuilder displays = new StringBuilder(("Fascia " + (b + 1).ToString()).PadRight(24, ' '));
                    displays[14] = ':';
                    displays[20] = ':';
                    vnode.String = displays.ToString();
                    vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    BaseNode.Panel_SetPLCCode(ref vnode.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vnode.ID, this.UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                    BaseNode.Panel_SetSubCode(ref vnode.ID, (byte)(b));
                    start_hh.CyclicMode = true;
                    start_mm.CyclicMode = true;
                    stop_hh.CyclicMode = true;
                    stop_mm.CyclicMode = true;
                    start_hh.EnterMode = true;
                    start_mm.EnterMode = true;
                    stop_hh.EnterMode = true;
                    stop_mm.EnterMode = true;
                    start_hh.StartData = 13;
                    start_mm.StartData = 16;
                    stop_hh.StartData = 19;
                    stop_mm.StartData = 22;

                    start_hh.Code = plc.Code;
                    start_hh.EUCode = 1;
                    start_hh.AccessRights = HMI.AccessRights.WRITEABLE;
                    start_hh.Type = Pin.Types.BYTE;
                    start_hh.Len = 1;
                    start_hh.MinValue = 0.0;
                    start_hh.MaxValue = 23.0;
                    start_hh.BinaryFormat = true;
                    start_hh.Base = 10;
                    start_hh.Digits = 0;
                    start_hh.RightAlign = false;
                    // Each band takes 4 setpoint bytes ordered start minute, start hour, stop
                    // minute, stop hour, so the start hour is at +1. Band 3 (b = 2) uses offsets
                    // 8..11.
                    start_hh.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + 1;

                    start_mm.Code = plc.Code;
                    start_mm.EUCode = 0;
                    start_mm.AccessRights = HMI.AccessRights.WRITEABLE;
                    start_mm.Type = Pin.Types.BYTE;
                    start_mm.Len = 1;
                    start_mm.MinValue = 0.0;
                    start_mm.MaxValue = 59.0;
                    start_mm.BinaryFormat = true;
                    start_mm.Base = 10;
                    start_mm.Digits = 0;
                    start_mm.RightAlign = false;
                    start_mm.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4);

                    stop_hh.Code = plc.Code;
                    stop_hh.EUCode = 1;
                    stop_hh.AccessRights = HMI.AccessRights.WRITEABLE;
                    stop_hh.Type = Pin.Types.BYTE;
                    stop_hh.Len = 1;
                    stop_hh.MinValue = 0.0;
                    stop_hh.MaxValue = 23.0;
                    stop_hh.BinaryFormat = true;
                    stop_hh.Base = 10;
                    stop_hh.Digits = 0;
                    stop_hh.RightAlign = false;
                    stop_hh.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + 3;

                    stop_mm.Code = plc.Code;
                    stop_mm.EUCode = 0;
                    stop_mm.AccessRights = HMI.AccessRights.WRITEABLE;
                    stop_mm.Type = Pin.Types.BYTE;
                    stop_mm.Len = 1;
                    stop_mm.MinValue = 0.0;
                    stop_mm.MaxValue = 59.0;
                    stop_mm.BinaryFormat = true;
                    stop_mm.Base = 10;
                    stop_mm.Digits = 0;
                    stop_mm.RightAlign = false;
                    stop_mm.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + 2;

                    groupnode.AddNode(vnode);
                }
            }
            else
            {
                // Weekly program: one group per day, with sub codes 245..251. Each group holds one
                // node per configured band and a day-enable node.
                for (int i = 0; i < 7; i++)
                {
                    // daily exports
                    GroupNode groupdaily = new GroupNode(Name);
                    BaseNode.Panel_SetPLCCode(ref groupdaily.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref groupdaily.ID, this.UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                    BaseNode.Panel_SetSubCode(ref groupdaily.ID, (byte)(245 + i));
                    groupdaily.String = day_names[i];
                    groupnode.AddNode(groupdaily);
                    
                    for (int b = 0; b < TotalBands; b++)
                    {
                        vnode = new VariablesNode();
                        vnode.VariablesCompare = 1;
                        vnode.AccessLevel = 1;                                    // Vado in modifica con m001 user livello 1
                        // Band nodes are exported only below the band count set on the panel being
                        // compiled. The other nodes are still built but not exported.
                        if (b < PanelCompiler.CompilingPanel.PONOFFBands)
                            vnode.Export = true;
                        else
                            vnode.Export = false;
                        PanelVariable start_hh = new PanelVariable();
                        PanelVariable start_mm = new PanelVariable();
                        PanelVariable stop_hh = new PanelVariable();
                        PanelVariable stop_mm = new PanelVariable();

                        vnode.Variables.Add(start_hh);
                        vnode.Variables.Add(start_mm);
                        vnode.Variables.Add(stop_hh);
                        vnode.Variables.Add(stop_mm);

                        StringBuilder displays = new StringBuilder(("Fascia " + (b + 1).ToString()).PadRight(24, ' '));
                        displays[14] = ':';
                        displays[20] = ':';
                        vnode.String = displays.ToString();
                        vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        BaseNode.Panel_SetPLCCode(ref vnode.ID, plc.UniqueID);
                        BaseNode.Panel_SetBlockCode(ref vnode.ID, this.UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                        // Sub code day * TotalBands + band. With 3 bands, day 2 band 1 gets 7, so
                        // the codes are contiguous over all days.
                        BaseNode.Panel_SetSubCode(ref vnode.ID, (byte)(i * TotalBands + b));
                        start_hh.CyclicMode = true;
                        start_mm.CyclicMode = true;
                        stop_hh.CyclicMode = true;
                        stop_mm.CyclicMode = true;
                        start_hh.EnterMode = true;
                        start_mm.EnterMode = true;
                        stop_hh.EnterMode = true;
                        stop_mm.EnterMode = true;
                        start_hh.StartData = 13;
                        start_mm.StartData = 16;
                        stop_hh.StartData = 19;
                        stop_mm.StartData = 22;

                        start_hh.Code = plc.Code;
                        start_hh.EUCode = 1;
                        start_hh.AccessRights = HMI.AccessRights.WRITEABLE;
                        start_hh.Type = Pin.Types.BYTE;
                        start_hh.Len = 1;
                        start_hh.MinValue = 0.0;
                        start_hh.MaxValue = 23.0;
                        start_hh.BinaryFormat = true;
                        start_hh.Base = 10;
                        start_hh.Digits = 0;
                        // Each day starts 32 bytes further on (8 bands x 4 bytes), whatever
                        // TotalBands is. The start hour of day 2 band 1 is at 2*32 + 4 + 1 = 69.
                        start_hh.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (b * 4) + 1;

                        start_mm.Code = plc.Code;
                        start_mm.EUCode = 0;
                        start_mm.AccessRights = HMI.AccessRights.WRITEABLE;
                        start_mm.Type = Pin.Types.BYTE;
                        start_mm.Len = 1;
                        start_mm.MinValue = 0.0;
                        start_mm.MaxValue = 59.0;
                        start_mm.BinaryFormat = true;
                        start_mm.Base = 10;
                        start_mm.Digits = 0;
                        start_mm.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (b * 4);

                        stop_hh.Code = plc.Code;
                        stop_hh.EUCode = 1;
                        stop_hh.AccessRights = HMI.AccessRights.WRITEABLE;
                        stop_hh.Type = Pin.Types.BYTE;
                        stop_hh.Len = 1;
                        stop_hh.MinValue = 0.0;
                        stop_hh.MaxValue = 23.0;
                        stop_hh.BinaryFormat = true;
                        stop_hh.Base = 10;
                        stop_hh.Digits = 0;
                        stop_hh.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (b * 4) + 3;

                        stop_mm.Code = plc.Code;
                        stop_mm.EUCode = 0;
                        stop_mm.AccessRights = HMI.AccessRights.WRITEABLE;
                        stop_mm.Type = Pin.Types.BYTE;
                        stop_mm.Len = 1;
                        stop_mm.MinValue = 0.0;
                        stop_mm.MaxValue = 59.0;
                        stop_mm.BinaryFormat = true;
                        stop_mm.Base = 10;
                        stop_mm.Digits = 0;
                        stop_mm.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (b * 4) + 2;

                        groupdaily.AddNode(vnode);
                    }

                    // Enabling
                    vnode = new VariablesNode();
                    // Day-enable node: a writable BOOL on bit i of the mask byte at
                    // SetpointAddress + 224. Under the label "Disattiva Giorno", a cleared bit
                    // shows "SI" and a set bit shows "NO".
                    pvar = new PanelVariable();
                    vnode.Variables.Add(pvar);
                    BaseNode.Panel_SetPLCCode(ref vnode.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vnode.ID, this.UniqueID);
                    vnode.String = pinname;
                    vnode.Name = day_names_enabling[i];
                    BaseNode.Panel_SetSubCode(ref vnode.ID, (byte)day_codes_enabling[i]);
                    pvar.Bit = i;
                    vnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                    vnode.Name = pinname;
                    vnode.Export = true;
                    vnode.String = "Disattiva Giorno";
                    pvar.AccessRights = HMI.AccessRights.WRITEABLE;
                    pvar.Code = plc.Code;
                    pvar.Type = Pin.Types.BOOL;
                    pvar.Len = 1;
                    pvar.Address = SetpointAddress + 224;
                    pvar.ZeroText = "SI";
                    pvar.OneText = "NO";

                    pvar.StartData = 24 - pvar.GetStandardEUDisplayString(pvar.Type).Length;
                    groupdaily.AddNode(vnode);
                }
            }

            return groupnode;
        }

        /// <summary>
        /// DISPLAY exports get the tree from GenerateHMINode2, with one node per hour and minute
        /// byte. Every other export type gets the buffer-based tree from GenerateHMINode1, which
        /// also uses page.
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            switch (type)
            {
                case HMI.ExportTypes.DISPLAY:
                    return GenerateHMINode2(plc);
            }
            return GenerateHMINode1(plc, page);
        }

        /// <summary>
        /// Builds the HMI tree for display export, with one analog node per hour, minute, day or
        /// month byte so a display can edit each value. It always describes all 8 bands and exports
        /// only the first two. It publishes only the single Y output.
        /// </summary>
        public HMINodeGroup GenerateHMINode2(PLC plc)
        {
            HMIAnalogNode anode;
            HMINodeGroup groupnode = new HMINodeGroup(Name);

            HMINode.HMIID_SetPLCCode(ref groupnode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref groupnode.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref groupnode.HMIID, 0);
            groupnode.Category = HMI.Categories.PONOFF_NODE;
            groupnode.Syncronize = true;
            groupnode.DisplayString = HMI.CreateDisplayString(Name, Name, HMINode.DisplayViewTypes.ITEMLIST);

            // calcola il tempo di gestione dell'importazione dal pacchetto dipendente dalla CPU
            int mstime = (Diagram.Parent as Program).SchedulingMilliseconds() * 50;

            // Info tells the HMI the program kind: "0" for daily, "1" for weekly. Every node below
            // samples at mstime, which is the program's scheduling period times 50; for example,
            // 20 ms gives 1000 ms.
            groupnode.Info = "0";
            if (Daily)
                groupnode.Info = "0";
            else
                groupnode.Info = "1";

            // Variabile Y
            HMIDigitalNode hdnode;
            // Only the single Y output is published here, even when MultiBOutput is set.
            Pin xpin = GetPin("Y");
            hdnode = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode(ref hdnode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref hdnode.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref hdnode.HMIID, (int)PONOFF_SUBIDS.CODE_Y);
            hdnode.Export = true;
            hdnode.Name = "Y";
            hdnode.AccessRights = HMI.AccessRights.READABLE;
            hdnode.Remark = Remark;
            hdnode.SamplingTime = mstime;
            hdnode.Code = plc.Code;
            hdnode.DisplayString = hdnode.Name;
            FillDigitalNode(ref hdnode, ref xpin);
            hdnode.OneText = "ON";
            hdnode.ZeroText = "OFF";
            groupnode.AddNode(hdnode);
            // Right-aligns the state in a 20-character line.
            hdnode.StartData1 = 20 - hdnode.GetStandardDisplayString().Length;
            bool IsExport = true;
            // Programma giornaliero
            if (Daily)
            {
                // Daily: eight band groups whatever TotalBands is, with bands 1 and 2 exported.
                // Each group combines its four nodes into one "F1   :     :" line, with fields at
                // positions 4, 7, 10 and 13.
                for (int i = 0; i < 8; i++)
                {
                    if (i < 2)
                        IsExport = true;
                    else
                        IsExport = false;

                    // daily exports
                    HMINodeGroup groupdaily = new HMINodeGroup(String.Format("F{0}", i + 1));
                    HMINode.HMIID_SetPLCCode(ref groupdaily.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref groupdaily.HMIID, this.UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                    HMINode.HMIID_SetSubCode(ref groupdaily.HMIID, (byte)i);
                    groupnode.AddNode(groupdaily);
                    groupdaily.Export = IsExport;
                    groupdaily.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    groupdaily.DisplayString = "F" + (i + 1).ToString() + "   :     :";
                    groupdaily.StartData1 = 4;
                    groupdaily.StartData2 = 7;
                    groupdaily.StartData3 = 10;
                    groupdaily.StartData4 = 13;

                    anode = new HMIAnalogNode();
                    // Start Hour
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                    // Sub codes are the enum bases plus the band. Band 3 (i = 2) gets 22, 136, 80
                    // and 192 for start hour, start minute, stop hour and stop minute.
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_HH_START + i));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_HH_Start", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    // In these nodes eucode 3 marks hours and 2 marks minutes. The festivity and
                    // holiday nodes below use 4 for days and 5 for months.
                    anode.eucode = 3;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 23.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    // Same 4-byte band layout as the panel nodes: +0 start minute, +1 start hour,
                    // +2 stop minute, +3 stop hour.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (i * 4) + 1;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    // Start Minute
                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_MM_START + i));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_MM_Start", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 2;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 59.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.SamplingTime = mstime;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (i * 4); // +0
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    // Stop Hour
                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + i));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_HH_Stop", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 3;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 23.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (i * 4) + 3;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    // Stop Minute
                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + i));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_MM_Stop", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 2;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 59.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (i * 4) + 2;
                    anode.SamplingTime = mstime;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);
                }
            }
            else
            {
                // Weekly: seven writable day-enable bits, then 7 x 8 band groups, 12 festivity
                // groups and 5 holiday groups, in that order.
                String[] day_names_daily = { "Lun", "Mar", "Mer", "Gio", "Ven", "Sab", "Dom" };
                for (int d = 0; d < 7; d++)
                {
                    hdnode = new HMIDigitalNode();
                    HMINode.HMIID_SetPLCCode(ref hdnode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref hdnode.HMIID, this.UniqueID);
                    // Sub codes CODE_MONDAY_STATE + d give 10..16. Each node reads bit d of the
                    // mask byte at SetpointAddress + 224.
                    HMINode.HMIID_SetSubCode(ref hdnode.HMIID, (byte)(PONOFF_SUBIDS.CODE_MONDAY_STATE + d));
                    hdnode.Export = true;
                    hdnode.Name = day_names_daily[d];
                    hdnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    hdnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                    hdnode.SamplingTime = mstime;
                    hdnode.Code = plc.Code;
                    hdnode.Type = Pin.Types.BOOL;
                    hdnode.Len = 1;
                    hdnode.CanonicalType = Pin.Types.BOOL;
                    hdnode.Address = SetpointAddress + 224;
                    hdnode.Bit = d;
                    hdnode.ZeroText = "OFF";
                    hdnode.OneText = "ON";
                    hdnode.DisplayString = day_names_daily[d];
                    groupnode.AddNode(hdnode);
                    hdnode.StartData1 = 20 - hdnode.GetStandardDisplayString().Length;
                }

                for (int d = 0; d < 7; d++)
                {
                    // Again all 8 bands for each day, with only the first two exported. The group
                    // sub code b + d*8 runs from 0 to 55.
                    for (int b = 0; b < 8; b++)
                    {
                        if (b < 2)
                            IsExport = true;
                        else
                            IsExport = false;

                        HMINodeGroup group_display = new HMINodeGroup(String.Format("F{0} {1}", b + 1, day_names_daily[d]));
                        HMINode.HMIID_SetPLCCode(ref group_display.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref group_display.HMIID, this.UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                        HMINode.HMIID_SetSubCode(ref group_display.HMIID, (byte)(b + d * 8));
                        groupnode.AddNode(group_display);
                        group_display.Export = IsExport;
                        group_display.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                        // Labels look like "F1 Lun    :     :". The fields sit at 9, 12, 15 and
                        // 18, further right than in the daily groups because of the day name.
                        group_display.DisplayString = "F" + (b + 1).ToString() + " " + day_names_daily[d] + "    :     :";
                        group_display.StartData1 = 9;
                        group_display.StartData2 = 12;
                        group_display.StartData3 = 15;
                        group_display.StartData4 = 18;



                        anode = new HMIAnalogNode();
                        // Start Hour
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                        // Band sub codes add d*8, so day 6 band 8 (d = 6, b = 7) gets 20 + 7 + 48
                        // = 75, the top of the start-hour range.
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_HH_START + b + d * 8));
                        anode.Export = IsExport;
                        anode.Name = String.Format("F{0}_HH_Start", b + 1);
                        anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 3;
                        anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                        anode.Type = Pin.Types.BYTE;
                        anode.CanonicalType = Pin.Types.BYTE;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0.0;
                        anode.MaxValue = 23.0;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0;
                        // The address is band*4 + day*32 + field offset. The start hour of day 1
                        // band 2 is at 4 + 32 + 1 = 37.
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + (d * 8 * 4) + 1;
                        anode.SamplingTime = mstime;
                        group_display.AddNode(anode);

                        // Start Minute
                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_MM_START + b + d * 8));
                        anode.Export = IsExport;
                        anode.Name = String.Format("F{0}_MM_Start", b + 1);
                        anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 2;
                        anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                        anode.Type = Pin.Types.BYTE;
                        anode.CanonicalType = Pin.Types.BYTE;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0.0;
                        anode.MaxValue = 59.0;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + (d * 8 * 4); // +0
                        anode.SamplingTime = mstime;
                        anode.SamplingTime = mstime;
                        group_display.AddNode(anode);

                        // Stop Hour
                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + b + d * 8));
                        anode.Export = IsExport;
                        anode.Name = String.Format("F{0}_HH_Stop", b + 1);
                        anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 3;
                        anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                        anode.Type = Pin.Types.BYTE;
                        anode.CanonicalType = Pin.Types.BYTE;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0.0;
                        anode.MaxValue = 23.0;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + 3 + (d * 8 * 4);
                        anode.SamplingTime = mstime;
                        group_display.AddNode(anode);

                        // Stop Minute
                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, this.UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + b + d * 8));
                        anode.Export = IsExport;
                        anode.Name = String.Format("F{0}_MM_Stop", b + 1);
                        anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 2;
                        anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                        anode.Type = Pin.Types.BYTE;
                        anode.CanonicalType = Pin.Types.BYTE;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0.0;
                        anode.MaxValue = 59.0;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (b * 4) + 2 + (d * 8 * 4);
                        anode.SamplingTime = mstime;
                        anode.SamplingTime = mstime;
                        group_display.AddNode(anode);
                    }
                }
                // Festivity dates come in pairs: i steps 0, 2, ..., 22, so 12 groups cover 24
                // dates. Only the groups for i = 0 and 2 are exported. Group sub codes are i + 80,
                // giving 80, 82, and so on.
                for (int i = 0; i < 24; i += 2)
                {
                    if (i < 4)
                        IsExport = true;
                    else
                        IsExport = false;
                    // daily exports
                    HMINodeGroup groupdaily = new HMINodeGroup(String.Format("Day{0}_{1}", i + 1, i + 2));
                    HMINode.HMIID_SetPLCCode(ref groupdaily.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref groupdaily.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                    HMINode.HMIID_SetSubCode(ref groupdaily.HMIID, (byte)(i + CONFIG_BUFFER));
                    groupnode.AddNode(groupdaily);
                    groupdaily.Export = IsExport;
                    groupdaily.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    // Labels look like "D01   -   D02   -". The day and month fields of the two
                    // dates are at 5/8 and 15/18.
                    groupdaily.DisplayString = "D" + (i + 1).ToString().PadLeft(2, '0') + "   -   D" + (i + 2).ToString().PadLeft(2, '0') + "   -";
                    groupdaily.StartData1 = 5;
                    groupdaily.StartData2 = 8;
                    groupdaily.StartData3 = 15;
                    groupdaily.StartData4 = 18;

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    // Node sub codes are i*4 + 0..3 under PONOFF_SETPOINTS1; i = 2 gives 8..11.
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(i * 4));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Day", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 31.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    // Each date is a day byte followed by a month byte, starting at offset 226. A
                    // group covers the 4 bytes from 226 + 2i, so i = 2 starts at 230.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 226 + (i * 2);
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(i * 4 + 1));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Month", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 12.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 226 + (i * 2) + 1;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(i * 4 + 2));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Day", i + 2);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 31.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 226 + (i * 2) + 2;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(i * 4 + 3));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Month", i + 2);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 12.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 226 + (i * 2) + 3;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);
                }
                // Holiday intervals: 5 groups with sub codes 128..132, of which only the first is
                // exported. Each is shown as an "IntN   -   to   -" line.
                for (int i = 0; i < 5; i++)
                {
                    if (i < 1)
                        IsExport = true;
                    else
                        IsExport = false;
                    // daily exports
                    HMINodeGroup groupdaily = new HMINodeGroup(String.Format("Holiday{0}", i + 1));
                    HMINode.HMIID_SetPLCCode(ref groupdaily.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref groupdaily.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS);
                    HMINode.HMIID_SetSubCode(ref groupdaily.HMIID, (byte)(i + 128));
                    groupnode.AddNode(groupdaily);
                    anode = new HMIAnalogNode();
                    groupdaily.Export = IsExport;
                    groupdaily.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    // The start date's day and month go at 6 and 9, and the stop date's at 15 and
                    // 18.
                    groupdaily.DisplayString = "Int" + (i + 1).ToString() + "   -   to   -";
                    groupdaily.StartData1 = 6;
                    groupdaily.StartData2 = 9;
                    groupdaily.StartData3 = 15;
                    groupdaily.StartData4 = 18;

                    
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    // Node sub codes are 0x90 + 4i + 0..3, so 144..163 over the five intervals.
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(0x90 + i * 4));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Day", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 31.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    // Each interval takes 4 bytes from offset 256: start day, start month, stop
                    // day, stop month. Interval 3 (i = 2) uses 264..267.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 256 + (i * 4);
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(0x90 + i * 4 + 1));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Month", i + 1);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 12.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 256 + (i * 4) + 1;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(0x90 + i * 4 + 2));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Day", i + 2);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 31.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 256 + (i * 4) + 2;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID + (int)BaseNode.BlockSubCode.PONOFF_SETPOINTS1);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(0x90 + i * 4 + 3));
                    anode.Export = IsExport;
                    anode.Name = String.Format("F{0}_Month", i + 2);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                    anode.Type = Pin.Types.BYTE;
                    anode.CanonicalType = Pin.Types.BYTE;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0.0;
                    anode.MaxValue = 12.0;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + 256 + (i * 4) + 3;
                    anode.SamplingTime = mstime;
                    groupdaily.AddNode(anode);
                }
            }
            // The group's display text is its Remark, or its Name when Remark is empty.
            groupnode.Remark = Remark;
            if (groupnode.Remark == "")
                groupnode.SetDisplayString(groupnode.Name, false);
            else
                groupnode.SetDisplayString(groupnode.Remark, false);
            return groupnode;
        }

        /// <summary>
        /// Builds the HMI tree for non-display exports: a parameterised XAML view plus nodes that
        /// expose whole setpoint regions as buffers rather than single bytes. The output nodes, the
        /// program buffer, the weekly day mask and the festivity and holiday buffers all use the
        /// layout the Parse methods read and write.
        /// </summary>
        public HMINodeGroup GenerateHMINode1(PLC plc, bool page)
        {
            HMINodeGroup groupnode = new HMINodeGroup(Name);

            HMINode.HMIID_SetPLCCode(ref groupnode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref groupnode.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref groupnode.HMIID, 0);
            groupnode.Category = HMI.Categories.PONOFFSA_NODE;
            groupnode.Syncronize = true;

            // calcola il tempo di gestione dell'importazione dal pacchetto dipendente dalla CPU
            int mstime = (Diagram.Parent as Program).SchedulingMilliseconds() * 50;

            groupnode.Info = "0";
            if (Daily)
                groupnode.Info = "0";
            else
                groupnode.Info = "1";

            // Band names are joined into a comma-separated list; ["Day","Night"] gives
            // "Day,Night". Null or empty BandNames gives an empty string.
            String bandnames = "";
            if (BandNames != null && BandNames.Length > 0)
            {
                for(int i = 0; i < BandNames.Length; i++)
                {
                    bandnames += BandNames[i];
                    if (i < BandNames.Length - 1)
                        bandnames += ",";
                }
            }

            groupnode.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.PONOFFSA, Remark);
            if (MultiBOutput)
                groupnode.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.PONOFFSA_3BAND_3VAR, Remark);
            else
                groupnode.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.PONOFFSA, Remark);
            // pinTipo is true when the first pin in Pins has the AND shape. In blocks built by
            // CreateForLibrary, that pin is Y.
            Boolean pinTipo = (Pins[0] as RalroVio.Controls.Pin).Shape == RalroVio.Controls.Pin.PinType.AND;
            // Fills the template's placeholders 1..8 with the mode, counts, output mode, band
            // names, overlap check and pinTipo. The literal "{0}" passed as argument 0 is inserted
            // as-is, so the result still has a {0} placeholder.
            groupnode.Xaml = String.Format(groupnode.Xaml, "{0}", Daily ? "True" : "False", TotalBands, TotalFestivities, TotalHolidays, MultiBOutput ? "True" : "False",
                bandnames, CheckBandOverlapping ? "True" : "False", pinTipo ? "True" : "False");

            Pin xpin = null;
            HMIDigitalNode hdnode;
            // One readable digital node per configured band, with sub codes 247 + i, or a single Y
            // node with CODE_Y.
            if(MultiBOutput)
            {
                for (int i = 0; i < TotalBands; i++)
                {
                    xpin = GetPin("Y" + (i + 1).ToString());
                    hdnode = new HMIDigitalNode();
                    HMINode.HMIID_SetPLCCode(ref hdnode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref hdnode.HMIID, UniqueID);
                    HMINode.HMIID_SetSubCode(ref hdnode.HMIID, (byte)((int)PONOFF_SUBIDS.CODE_Y1 + i));
                    hdnode.Export = true;
                    hdnode.Name = "Y" + (i + 1).ToString();
                    hdnode.AccessRights = HMI.AccessRights.READABLE;
                    hdnode.Remark = Remark;
                    hdnode.SamplingTime = mstime;
                    hdnode.Code = plc.Code;
                    FillDigitalNode(ref hdnode, ref xpin);
                    FillBlockDigitalNodeXaml(hdnode, HMI.ExportTypes.OPC_DATABASETELE, this);
                    groupnode.AddNode(hdnode);
                }
            }
            else
            {
                xpin = GetPin("Y");
                hdnode = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref hdnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref hdnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref hdnode.HMIID, (int)PONOFF_SUBIDS.CODE_Y);
                hdnode.Export = true;
                hdnode.Name = "Y";
                hdnode.AccessRights = HMI.AccessRights.READABLE;
                hdnode.Remark = Remark;
                hdnode.SamplingTime = mstime;
                hdnode.Code = plc.Code;
                FillDigitalNode(ref hdnode, ref xpin);
                FillBlockDigitalNodeXaml(hdnode, HMI.ExportTypes.OPC_DATABASETELE, this);
                groupnode.AddNode(hdnode);
            }

            HMIBufferNode hbnode;
            // Programma
            if (Daily)
            {
                // Daily: the whole program as one BITSTRING buffer of 4 bytes per configured band
                // starting at SetpointAddress; 3 bands give 12 bytes.
                hbnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref hbnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref hbnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref hbnode.HMIID, (int)PONOFF_SUBIDS.CODE_ALL);
                hbnode.Export = true;
                hbnode.Name = "Program";
                hbnode.Len = 4 * TotalBands;
                hbnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                hbnode.Remark = "";
                hbnode.SamplingTime = 10000;
                hbnode.Code = plc.Code;
                hbnode.Type = Pin.Types.BITSTRING;
                hbnode.CanonicalType = Pin.Types.BITSTRING;
                hbnode.Address = SetpointAddress;
                groupnode.AddNode(hbnode);
            }
            else
            {
                hbnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref hbnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref hbnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref hbnode.HMIID, (int)PONOFF_SUBIDS.CODE_ALL);
                hbnode.Export = true;
                hbnode.Name = "Program";
                // A weekly program is 7 days of 32 bytes (8 bands of 4 bytes), so 224 bytes
                // whatever the bands count.
                hbnode.Len = 4 * 8 * 7;
                hbnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                hbnode.Remark = "";
                hbnode.SamplingTime = 10000;
                hbnode.Code = plc.Code;
                hbnode.Type = Pin.Types.BITSTRING;
                hbnode.CanonicalType = Pin.Types.BITSTRING;
                hbnode.Address = SetpointAddress;
                groupnode.AddNode(hbnode);

                // Weekly programs also expose the day-enable mask byte at offset 224 as a 0..255
                // value, one bit per day.
                HMIAnalogNode dnode = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref dnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref dnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref dnode.HMIID, (int)PONOFF_SUBIDS.CODE_DAY_STATES);
                dnode.Export = true;
                dnode.Name = "DayStatus";
                dnode.Len = 1;
                dnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                dnode.Remark = "";
                dnode.Code = plc.Code;
                dnode.Type = Pin.Types.BYTE;
                dnode.CanonicalType = Pin.Types.BYTE;
                dnode.SamplingTime = 10000;
                dnode.MinValue = 0.0;
                dnode.MaxValue = 255;
                dnode.Address = SetpointAddress + 224;
                groupnode.AddNode(dnode);
            }
            // Festivity
            if (TotalFestivities > 0)
            {
                // Present only when festivities are configured: 2 bytes each from offset 226, so
                // 15 festivities cover 226..255.
                hbnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref hbnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref hbnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref hbnode.HMIID, (int)PONOFF_SUBIDS.CODE_FESTIVITY);
                hbnode.Export = true;
                hbnode.Name = "Festivities";
                hbnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                hbnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                hbnode.SamplingTime = 10000;
                hbnode.Code = plc.Code;
                hbnode.Type = Pin.Types.BITSTRING;
                hbnode.CanonicalType = Pin.Types.BITSTRING;
                hbnode.Address = SetpointAddress + 224 + 2;
                hbnode.Len = TotalFestivities * 2;
                groupnode.AddNode(hbnode);
            }
            // Holiday
            if (TotalHolidays > 0)
            {
                // Present only when holidays are configured: 4 bytes each from offset 256, so 7
                // intervals cover 256..283, the end of the weekly buffer.
                hbnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref hbnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref hbnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref hbnode.HMIID, (int)PONOFF_SUBIDS.CODE_HOLIDAY);
                hbnode.Export = true;
                hbnode.Name = "Holidays";
                hbnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                hbnode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                hbnode.SamplingTime = 10000;
                hbnode.Code = plc.Code;
                hbnode.Type = Pin.Types.BITSTRING;
                hbnode.CanonicalType = Pin.Types.BITSTRING;
                hbnode.Address = SetpointAddress + 256;
                hbnode.Len = TotalHolidays * 4;
                groupnode.AddNode(hbnode);
            }

            groupnode.Remark = Remark;
            if (groupnode.Remark == "")
                groupnode.SetDisplayString(groupnode.Name, page);
            else
                groupnode.SetDisplayString(groupnode.Remark, page);
            // Each direct child shows its Name. StartData1 right-aligns it in a 40-column line for
            // pages, or 20 columns otherwise, based on the length of the standard display string.
            foreach (HMINode node in groupnode.Nodes)
            {
                String ss = node.GetStandardDisplayString();
                node.DisplayString = node.Name;
                if (page)
                    node.StartData1 = 40 - ss.Length;
                else
                    node.StartData1 = 20 - ss.Length;
            }

            return groupnode;
        }
        #endregion

        #region Programmazione

        /// <summary>
        /// In-memory form of a schedule: start and stop times indexed [day, band] (7 x 8),
        /// day-enable flags, single festivity dates, and holiday start and stop dates. The Parse
        /// methods set Days to 1 or 7, and Parse(block) also sets MaxBands.
        /// </summary>
        public class OnOffProgram
        {
            public TimeHHMM[,] StartTime;
            public TimeHHMM[,] StopTime;
            public Date[] SpecialDate;
            public Date[] StartDate;
            public Date[] StopDate;
            public Boolean[] Active;
            public int MaxBands;
            public int Days;
            /// <summary>
            /// Default sizes are 24 festivity dates and 5 holiday intervals. TimeHHMM cells start
            /// at 00:00.
            /// </summary>
            public OnOffProgram()
            {
                StartTime = new TimeHHMM[7, 8];
                StopTime = new TimeHHMM[7, 8];
                SpecialDate = new Date[24];
                StartDate = new Date[5];
                StopDate = new Date[5];
                Active = new Boolean[7];
            }
            /// <summary>
            /// Builds a program with 16-entry date arrays for Parse(block) to fill, replacing the
            /// arrays the constructor allocated.
            /// </summary>
            public static OnOffProgram CreateOnOffProgramSA()
            {
                OnOffProgram dst = new OnOffProgram();

                dst.StartTime = new TimeHHMM[7, 8];
                dst.StopTime = new TimeHHMM[7, 8];
                dst.SpecialDate = new Date[16];
                dst.StartDate = new Date[16];
                dst.StopDate = new Date[16];
                dst.Active = new Boolean[7];
                return dst;
            }
        }

        /// <summary>
        /// A clock time kept as the two bytes the setpoint buffer stores per time; the default is
        /// 00:00.
        /// </summary>
        public struct TimeHHMM
        {
            public byte Hours;
            public byte Minutes;
        }

        /// <summary>
        /// Writes p into the block's setpoint buffer. The buffer is cleared first, so bands beyond
        /// TotalBands, unused dates and inactive days all end up zero. Each band takes 4 bytes at
        /// day*32 + band*4 (start minute, start hour, stop minute, stop hour); day 2 band 1 fills
        /// 68..71. A null buffer makes Array.Clear throw.
        /// </summary>
        public static void Parse(POnOffBlockWce block, OnOffProgram p)
        {
            int idx = 0;
            byte[] buf = block.PrimitiveModule.DefaultSetpointBuffer;
            int curMask = 224;
            Array.Clear(buf, 0, buf.Length);

            if (block.Daily)
                p.Days = 1;
            else
            {
                buf[curMask] = 0;
                p.Days = 7;
            }
            for (int d = 0; d < p.Days; d++)
            {
                if (p.Days == 7)
                {
                    // Active days set their bit in byte 224. Active = {true, false, true, false,
                    // ...} gives 0b101 in the low bits.
                    if (p.Active[d])
                        buf[curMask] |= (byte)(1 << d);
                    else
                        buf[curMask] &= (byte)~(1 << d);
                }
                // TotalBands must not be above 8, the band dimension of the time arrays.
                for (int b = 0; b < block.TotalBands; b++)
                {
                    int baseidx = (b * 4) + (d * 8 * 4);
                    buf[baseidx + 0] = p.StartTime[d, b].Minutes;
                    buf[baseidx + 1] = p.StartTime[d, b].Hours;
                    buf[baseidx + 2] = p.StopTime[d, b].Minutes;
                    buf[baseidx + 3] = p.StopTime[d, b].Hours;
                }
            }
            // Festivities (day, month) start at 226 and holidays (start day, start month, stop
            // day, stop month) at 256. These offsets exist only in the 284-byte weekly buffer. In
            // the 32-byte daily buffer, these loops stay inside it only while the counts are zero.
            idx = 226;
            for (int i = 0; i < block.TotalFestivities; i++)
            {
                buf[idx++] = (byte)p.SpecialDate[i].Day;
                buf[idx++] = (byte)p.SpecialDate[i].Month;
            }
            idx = 256;
            for (int i = 0; i < block.TotalHolidays; i++)
            {
                buf[idx++] = (byte)p.StartDate[i].Day;
                buf[idx++] = (byte)p.StartDate[i].Month;
                buf[idx++] = (byte)p.StopDate[i].Day;
                buf[idx++] = (byte)p.StopDate[i].Month;
            }
        }

        /// <summary>
        /// Reads the setpoint buffer back into a new program: the reverse of the other Parse, with
        /// the same offsets, and the day count taken from Daily. Entries past the configured band,
        /// festivity and holiday counts keep their defaults. Reading the date offsets needs the
        /// weekly buffer unless the counts are zero.
        /// </summary>
        public static OnOffProgram Parse(POnOffBlockWce block)
        {
            int time2i;
            int memoryidx;
            byte h1, m1, h2, m2;
            int festidx = 226;
            int holidx = 256;
            int curMask = 224;
            byte[] buf = block.PrimitiveModule.DefaultSetpointBuffer;
            OnOffProgram p = OnOffProgram.CreateOnOffProgramSA();

            if (block.Daily)
                p.Days = 1;
            else
                p.Days = 7;
            for (int d = 0; d < p.Days; d++)
            {
                if (p.Days == 7)
                    p.Active[d] = (buf[curMask] & (1 << d)) == (1 << d);

                // time2i counts up in step with b, so time2i - 1 equals b on each pass.
                time2i = 0;
                for (int b = 0; b < block.TotalBands; b++)
                {
                    memoryidx = ((d * 32) + (b * 4));
                    m1 = buf[memoryidx + 0];
                    h1 = buf[memoryidx + 1];
                    m2 = buf[memoryidx + 2];
                    h2 = buf[memoryidx + 3];
                    time2i++;
                    p.StartTime[d, time2i - 1].Hours = h1;
                    p.StartTime[d, time2i - 1].Minutes = m1;
                    p.StopTime[d, time2i - 1].Hours = h2;
                    p.StopTime[d, time2i - 1].Minutes = m2;
                }
            }
            festidx = 226;
            // Festivity i is read from 226 + 2i; the third one comes from bytes 230 and 231.
            for (int i = 0; i < block.TotalFestivities; i++)
            {
                int idx2 = (i * 2) + festidx;
                p.SpecialDate[i].Day = buf[idx2+0];
                p.SpecialDate[i].Month = buf[idx2+1];
            }
            holidx = 256;

            for (int i = 0; i < block.TotalHolidays; i++)
            {
                int idx2 = (4 * i) + holidx;
                p.StartDate[i].Day = buf[idx2 + 0];
                p.StartDate[i].Month = buf[idx2 + 1];
                p.StopDate[i].Day = buf[idx2 + 2];
                p.StopDate[i].Month = buf[idx2 + 3];
            }
            p.MaxBands = block.TotalBands;
            return p;
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Sets the limits the count setters check (8 bands, 15 festivities, 7 holidays) and an
        /// all-zero 80-byte configuration buffer. That buffer reads as 0 bands, weekly mode and
        /// every flag clear. No pins are created here, so setters that look up pins work only after
        /// pins are added, as CreateForLibrary does.
        /// </summary>
        public POnOffBlockWce()
        {
            MaxBands = 8;
            MaxFestivities = 15;
            MaxHolidays = 7;

            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 500;
            PrimitiveModule.ISC = 14;
            Help1 = "intro_ponoff.htm";
            Help2 = "configuration_ponoff.htm";
            Help3 = "setpoints_ponoff.htm";

            // One default band name, the same as the first name the TotalBands setter generates.
            BandNames = new String[1];
            BandNames[0] = "F1";
        }

        #endregion

        #region Library
        /// <summary>
        /// Builds a ready-to-place block with pins Y, Y1..Ymaxbands, E, T1 and T0, the requested
        /// band count and mode, and no festivities or holidays. Its default program runs band 1
        /// from 00:00 to 23:59 on every day it covers.
        /// </summary>
        public static POnOffBlockWce CreateForLibrary(int bands, int maxbands, Boolean daily)
        {
            POnOffBlockWce block = new POnOffBlockWce();
            block.Pins = new System.Collections.ArrayList();
            block.Pins.Clear();
            block.Name = "P?";
            // Y is hidden here, but the TotalBands setter below shows it again because
            // MultiBOutput is still clear.
            block.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.BOOL, true, 1, 3, RalroVio.Controls.Pin.PinType.YPOS));
            block.GetPin("Y").Hide = true;
            // MaxBands and the Yn pins must be set before TotalBands, because its setter rejects
            // values above MaxBands and looks up every pin from Y1 to Y(MaxBands).
            block.MaxBands = maxbands;
            for (int i = 0; i < block.MaxBands; i++)
                block.Pins.Add(new RalroVio.Controls.Pin("Y" + (i + 1).ToString(), RalroVio.Controls.Pin.Types.BOOL, true, 1 + i, 3, RalroVio.Controls.Pin.PinType.YPOS));

            // Daily is still clear at this point, so the setter's RebuildBuffers creates the
            // 284-byte weekly buffer. Setting Daily below shrinks it to 32 bytes when needed.
            block.TotalBands = bands;
            block.MultiBOutput = false;
            block.UseT1_T0 = false;
            block.UseEInt = false;
            block.Pins.Add(new RalroVio.Controls.Pin("E", RalroVio.Controls.Pin.Types.BOOL, false, 2, 0, RalroVio.Controls.Pin.PinType.YPOS));
            block.GetPin("E").Hide = true;
            block.Pins.Add(new RalroVio.Controls.Pin("T1", RalroVio.Controls.Pin.Types.BIT, false, 0, 0, RalroVio.Controls.Pin.PinType.YPOS));
            block.GetPin("T1").Hide = true;
            block.Pins.Add(new RalroVio.Controls.Pin("T0", RalroVio.Controls.Pin.Types.BIT, false, 1, 0, RalroVio.Controls.Pin.PinType.YPOS));
            block.GetPin("T0").Hide = true;


            block.Daily = daily;
            // The counts are zeroed before Parse, so its festivity and holiday loops write nothing
            // and stay inside a 32-byte daily buffer.
            block.TotalHolidays = 0;
            block.TotalFestivities = 0;
            // Band 1 covers 00:00..23:59 on one day (daily) or on all seven days, and each of
            // those days is marked active. The other bands stay at 00:00..00:00.
            OnOffProgram p = new OnOffProgram();
            for (int d = 0; d < (block.Daily ? 1 : 7); d++)
            {
                p.StartTime[d, 0].Hours = 0;
                p.StartTime[d, 0].Minutes = 0;
                p.StopTime[d, 0].Hours = 23;
                p.StopTime[d, 0].Minutes = 59;
                p.Active[d] = true;
            }
            Parse(block, p);
            // Reshape runs last, after all flags are final, so the rows and the serialized VarRows
            // and VarColumns match the finished configuration.
            block.Reshape();
            return block;
        }
        #endregion

        #region Compilazione

        /// <summary>
        /// Copies pin bindings into the configuration buffer. It writes the T1 and T0 addresses (a
        /// dummy zero address when a pin is hidden), the output addresses and one-hot masks, the
        /// NegateY flag, and the address and mask of input E.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            QuantumTime = 0;

            Pin p = GetPin("T1");

            if (p.Hide)
            {
                AddressTon = DummyShortZeroAddress;
            }
            else
            {
                AddressTon = p.AbsoluteAddress;
            }

            p = GetPin("T0");

            if (p.Hide)
            {
                AddressToff = DummyShortZeroAddress;
            }
            else
            {
                AddressToff = p.AbsoluteAddress;
            }
            // p now refers to T0, so only T0's visibility decides UseT1_T0.
            UseT1_T0 = !p.Hide;
            UseEInt = false;

            // Separate outputs: band i (1-based) goes to slot i - 1, so Y3 writes bytes 48..51 and
            // mask byte 74. NegateY is a single bit, so it ends up set from the last band pin
            // handled.
            if (MultiBOutput)
            {
                for (int i = 1; i <= TotalBands; i++)
                {
                    p = GetPin("Y" + i.ToString());
                    SetAddressY(i - 1, p.AbsoluteAddress);
                    SetMaskY(i - 1, p.Bit);
                    NegateY = p.Shape == Pin.PinType.AND;
                }
            }
            else
            {
                p = GetPin("Y");
                AddressY = p.AbsoluteAddress;
                MaskY = p.Bit;
                NegateY = p.Shape == Pin.PinType.AND;
            }
            
            p = GetPin("E");

            if (p.Hide)
            {
                //Serve per evitare che il codice venga legato all'uscita 0 anziché essere libero
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }

            // AddressE and MaskE fill bytes 24..28. For a hidden E they take the dummy true
            // address and bit assigned just above, and the pin keeps those values afterwards.
            AddressE = p.AbsoluteAddress;

            MaskE = p.Bit;
        }

        #endregion
    }

}
