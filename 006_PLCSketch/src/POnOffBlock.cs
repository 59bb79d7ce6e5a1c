/*
 * Models a programmable on/off timer block whose settings live in two byte buffers. The first is a
 * 16-byte configuration buffer holding mode flags and packed addresses. The second is a setpoint
 * buffer laid out either as one day of eight time bands (32 bytes) or as seven days plus a
 * day-activation byte, 24 special dates and 5 date ranges (293 bytes). The Daily property picks
 * the layout and resizes the setpoint buffer, and each node generator branches on it. The two
 * Parse overloads convert between OnOffProgram and that byte layout, while the panel and HMI
 * generators build node trees whose addresses point at the same offsets.
 */
using System;
using System.Text;
using System.Windows.Forms;
using LorleLor;
using SelriVo.Designer;
using System.Collections;
using SelriVo.Icons;

namespace PLCSketch
{
    /// <summary>
    /// Blocco On/Off Programmabile Avanzato
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class POnOffBlock : CodeBlock
    {
        // Fascia Oraria
        public struct TimeHHMM
        {
            /// <summary>
            /// Hours and minutes are kept as single bytes so a band copies straight into the
            /// setpoint buffer. Parse writes minutes before hours for each time, so a start of
            /// 07:30 becomes the bytes 30, 7.
            /// </summary>
            public byte Hours;
            public byte Minutes;
        }
        // Programma
        public class OnOffProgram
        {
            /// <summary>
            /// Indexed [day, band], giving 7 days by 8 bands. In daily mode Parse writes and reads
            /// only row 0. When Parse writes the buffer, a band whose start and stop are both 00:00
            /// ends that day's list.
            /// </summary>
            public TimeHHMM[,] StartTime;
            /// <summary>
            /// Paired with StartTime by the same [day, band] index. Parse stores stop minutes then
            /// stop hours right after the start pair, so each band takes four bytes and eight bands
            /// fill one 32-byte day area.
            /// </summary>
            public TimeHHMM[,] StopTime;
            /// <summary>
            /// Up to 24 single dates, each saved as a day byte then a month byte from setpoint
            /// offset 225. On write, an entry with day or month 0 ends the list with a 0xff marker.
            /// </summary>
            public RalroVio.Controls.Date[] SpecialDate;
            /// <summary>
            /// StartDate[n] and StopDate[n] together form range n. Five ranges of four bytes each
            /// are stored from offset 273, and only the start date is checked for the zero end
            /// marker.
            /// </summary>
            public RalroVio.Controls.Date[] StartDate;
            public RalroVio.Controls.Date[] StopDate;
            /// <summary>
            /// One flag per day. Parse maps index i to bit i of setpoint byte 224, the same bit the
            /// node generators pair with entry i of their day-name tables.
            /// </summary>
            public bool[] Active;
            /// <summary>
            /// Only the reading Parse raises this value, and it ends as the largest band count
            /// found on any day. For example, two bands on day 0 and three on day 1 leave it at 3.
            /// The writing Parse ignores it.
            /// </summary>
            public int MaxBands;
            /// <summary>
            /// Both Parse overloads set this to 1 in daily mode or 7 otherwise, so any value a
            /// caller stores is overwritten before use.
            /// </summary>
            public int Days;
            /// <summary>
            /// The array sizes mirror the buffer layout: 7x8 bands, 24 special dates, 5 ranges and
            /// 7 activation flags. TimeHHMM is a struct, so each band starts at 00:00, which the
            /// writing Parse treats as the end of a day's list.
            /// </summary>
            public OnOffProgram()
            {
                StartTime = new TimeHHMM[7, 8];
                StopTime = new TimeHHMM[7, 8];
                SpecialDate = new RalroVio.Controls.Date[24];
                StartDate = new RalroVio.Controls.Date[5];
                StopDate = new RalroVio.Controls.Date[5];
                Active = new bool[7];
            }
        }
        // Configuration buffer's length
        protected const int CONFIG_BUFFER = 16;
        // Setpoint buffer's length for daily configuration
        protected const int SETPOINTS_BUFFER_DAILY = 32;
        // Setpoint buffer's length for yearly configuration
        protected const int SETPOINTS_BUFFER_YEAR = 293;

        /// <summary>
        /// The setpoint address is packed into configuration bytes 9 to 11 (CONFIG_BUFFER - 7 = 9).
        /// Only three bytes are kept, so the readable range is 0 to 0xFFFFFF. Generators add fixed
        /// offsets such as 224, 225 and 273 to it to reach the activation byte and the date tables.
        /// </summary>
        public override int SetpointAddress
        {
            get
            {
                int Start=CONFIG_BUFFER - 7;
                // A zero fourth byte is appended so BitConverter.ToInt32 gets the four bytes it
                // needs. The three stored bytes therefore form the low part of the value, in
                // BitConverter's byte order.
                return BitConverter.ToInt32(new byte[]
				                        {
				                        	PrimitiveModule.ConfigurationBuffer[Start + 0],
				                        	PrimitiveModule.ConfigurationBuffer[Start + 1],
				                        	PrimitiveModule.ConfigurationBuffer[Start + 2],
				                        	0x00
				                        }, 0);
            }
            set
            {
                byte[] Address;
                int Start=CONFIG_BUFFER - 7;
                // GetBytes returns four bytes and the fourth is dropped. A value above 0xFFFFFF
                // loses its top byte, so 0x01000010 reads back as 0x000010.
                Address = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Start + 0]=Address[0];
				PrimitiveModule.ConfigurationBuffer[Start + 1]=Address[1];
				PrimitiveModule.ConfigurationBuffer[Start + 2]=Address[2];
            }
        }
        /// <summary>
        /// Operation
        /// </summary>
        public bool Daily
        {
            get
            {
                // Bit 0 of configuration byte 8 holds the mode: set means daily, clear means
                // yearly. A freshly constructed block has a zeroed buffer, so it reads as yearly
                // until the setter runs.
                return (PrimitiveModule.ConfigurationBuffer[8] & 0x01) == 0x01;
            }
            set
            {
                // Setting the mode also swaps the block's image. It also makes the default
                // setpoint buffer match the chosen layout: 32 bytes for daily, 293 for yearly.
                if (value)
                {
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
                    ImageResource = "IMG_PONOFFDAILY";
                    // The buffer is replaced only when it is missing or has the wrong size. A
                    // replacement is a new zero-filled array, so switching modes discards the
                    // previous program, while setting the same mode again keeps it.
                    if (PrimitiveModule.DefaultSetpointBuffer == null ||
                        PrimitiveModule.DefaultSetpointBuffer.Length != SETPOINTS_BUFFER_DAILY)
                    {
                        PrimitiveModule.DefaultSetpointBuffer = new byte[SETPOINTS_BUFFER_DAILY];
                    }
                }
                else
                {
                    // 0xff - 0x01 is 0xFE, which clears bit 0 and leaves the other flags in byte
                    // 8, such as the NegateY bit, as they were.
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xff - 0x01;
                    ImageResource = "IMG_PONOFF";
                    if (PrimitiveModule.DefaultSetpointBuffer == null ||
                        PrimitiveModule.DefaultSetpointBuffer.Length != SETPOINTS_BUFFER_YEAR)
                    {
                        PrimitiveModule.DefaultSetpointBuffer = new byte[SETPOINTS_BUFFER_YEAR];
                    }
                }
            }
        }
        /// <summary>
        /// NegateY
        /// </summary>
        public bool NegateY
        {
            // Write-only flag stored in bit 1 of configuration byte 8, where 0xff - 0x02 = 0xFD
            // clears just that bit. AnalyzePinAndFillCfgBuffer sets it from the Y pin's shape.
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x02;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xff - 0x02;
            }
        }
        /// <summary>
        /// AddressY
        /// </summary>
        public int AddressY
        {
            // Write-only. It packs the low three bytes of the address into configuration bytes 12
            // to 14 (CONFIG_BUFFER - 4 to CONFIG_BUFFER - 2), in the same byte order
            // SetpointAddress uses.
            set
            {
                byte[] Address;
                Address = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[CONFIG_BUFFER - 4]=Address[0];
				PrimitiveModule.ConfigurationBuffer[CONFIG_BUFFER - 3]=Address[1];
				PrimitiveModule.ConfigurationBuffer[CONFIG_BUFFER - 2]=Address[2];
            }
        }
        /// <summary>
        /// MaskY
        /// </summary>
        public byte MaskY
        {
            set
            {
                // Stores a one-hot mask in configuration byte 15 rather than the bit number: bit 3
                // gives 0x08 and bit 0 gives 0x01. Because of the byte cast, values 8 to 31
                // produce 0.
                PrimitiveModule.ConfigurationBuffer[CONFIG_BUFFER - 1] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Generate node for display
        /// </summary>
        public GroupNode GenerateNodeforDisplay2(PLC plc)
        {
            // Builds a display panel tree with one read-only entry for output Y. It then adds
            // either eight editable band rows (daily) or seven day-activation flags followed by
            // eight band groups, each holding one row per day (yearly). Band rows address the
            // setpoint buffer through PrimitiveModule.SetpointsBufferAddress at four bytes per
            // band. They use UniqueID + 16384 as their block code, distinct from the UniqueID used
            // by the Y and day-state entries.
            GroupNode group;
            VariablesNode vars;
            PanelVariable var;
            RalroVio.Controls.Pin pin;
            string pinname="";
            group = new GroupNode(Name);
            // Each ID is composed in three calls, for PLC code, block code and sub code, each
            // writing into the same ID by reference. The group itself gets sub code 0.
            BaseNode.Panel_SetPLCCode(ref group.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref group.ID, UniqueID);
            BaseNode.Panel_SetSubCode(ref group.ID, 0);
            group.Category = BaseNode.Categories.PONOFF_NODE;

            vars = new VariablesNode();
            var = new PanelVariable();
            vars.Variables.Add(var);
            BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID);
            pinname = "Y";
            BaseNode.Panel_SetSubCode(ref group.ID, (byte)PONOFF_SUBIDS.CODE_Y);
            // The remark text comes from the application's string resources by key; the Name and
            // String shown are the pin name "Y".
            vars.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
            vars.Name = pinname;
            vars.String=pinname;
            vars.Export = true;
            // Y is read-only on the panel. FillDigitalNode receives the Y pin returned by GetPin,
            // by reference, to complete the entry.
            var.AccessRights = HMI.AccessRights.READABLE;
            var.Code = plc.Code;
            pin = GetPin(pinname);
            FillDigitalNode(ref var, ref pin);
            // The start column is the 24-column line width minus the length of the value text,
            // which puts the value's last character at the right edge. A 3-character value starts
            // at column 21.
            var.StartData = 24 - var.GetStandardEUDisplayString(var.Type).Length;
            group.AddNode(vars);

            // These three tables are indexed in parallel by day 0 to 6. They give the display
            // label, the node name and the sub code for that day's activation bit.
            string[] DayNames = { 
                "Lunedi",
                "Martedi", 
                "Mercoledi", 
                "Giovedi", 
                "Venerdi", 
                "Sabato", 
                "Domenica"};
            string[] PinNames = { 
                "MonState", 
                "TueState", 
                "WenState", 
                "ThuState", 
                "FriState", 
                "SatState",
                "SunState"};
            int[] DispBit = { 
                (int)PONOFF_SUBIDS.CODE_MONDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_TUESDAY_STATE,
                (int)PONOFF_SUBIDS.CODE_WENESDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_THURSDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_FRIDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_SATURDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_SUNDAY_STATE };

            // Daily reads configuration bit 0, so the tree shape follows the mode set last, not
            // the size of the setpoint buffer.
            if (Daily)
            {
                for (int n = 0; n < 8; n++)
                {
                    vars = new VariablesNode();
                    // Each row holds four variables in the order start hour, start minute, stop
                    // hour, stop minute, matching the column and address assignments below.
                    PanelVariable vh = new PanelVariable();
                    PanelVariable vm = new PanelVariable();
                    PanelVariable eh = new PanelVariable();
                    PanelVariable em = new PanelVariable();

                    vars.Variables.Add(vh);
                    vars.Variables.Add(vm);
                    vars.Variables.Add(eh);
                    vars.Variables.Add(em);
                    vars.AccessLevel=1;
                    // Each band label is padded to 24 characters so that columns 14 and 20 exist
                    // before the colons are written. "Fascia 1" has 8 characters, and the
                    // remaining 16 are spaces.
                    StringBuilder band = new StringBuilder(("Fascia " + (n + 1).ToString()).PadRight(24, ' '));
                    band[14] = ':';
                    band[20] = ':';
                    vars.String=band.ToString();
                    vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                    // Band rows use UniqueID + 16384 as block code and the band index as sub code,
                    // so bands 0 to 7 get sub codes 0 to 7 under that block code.
                    BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID + 16384);
                    BaseNode.Panel_SetSubCode(ref vars.ID, (byte)n);
                    // The four values are placed at columns 13, 16, 19 and 22 of the 24-character
                    // line, around the colons at 14 and 20, in the order start hour, start minute,
                    // stop hour, stop minute.
                    vh.StartData=13;
                    vm.StartData=16;
                    eh.StartData=19;
                    em.StartData=22;
                    vh.Code = plc.Code;
                    vh.EUCode = 1;
                    vh.AccessRights = HMI.AccessRights.WRITEABLE;
                    vh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    vh.Len = 1;
                    // Hours are limited to 0..23 and minutes, below, to 0..59. These are the only
                    // value checks applied before a band byte is written from the panel.
                    vh.MinValue = 0.0;
                    vh.MaxValue = 23.0;
                    vh.BinaryFormat = true;
                    vh.Base = 10;
                    vh.Digits = 0;
                    vh.RightAlign = false;
                    // Band n occupies four bytes from n * 4, in the order start minutes, start
                    // hours, stop minutes, stop hours, matching what Parse writes. The start hour
                    // is therefore at +1: for band 2 the bytes are +8 to +11, and this field reads
                    // +9.
                    vh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 1;

                    vm.Code = plc.Code;
                    vm.EUCode = 0;
                    vm.AccessRights = HMI.AccessRights.WRITEABLE;
                    vm.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    vm.Len = 1;
                    vm.MinValue = 0.0;
                    vm.MaxValue = 59.0;
                    vm.BinaryFormat = true;
                    vm.Base = 10;
                    vm.Digits = 0;
                    vm.RightAlign = false;
                    // Minutes come before hours within each time, so the start minute is at +0 and
                    // the stop minute below is at +2.
                    vm.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 0;

                    eh.Code = plc.Code;
                    eh.EUCode = 1;
                    eh.AccessRights = HMI.AccessRights.WRITEABLE;
                    eh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    eh.Len = 1;
                    eh.MinValue = 0.0;
                    eh.MaxValue = 23.0;
                    eh.BinaryFormat = true;
                    eh.Base = 10;
                    eh.Digits = 0;
                    eh.RightAlign = false;
                    eh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 3;

                    em.Code = plc.Code;
                    em.EUCode = 0;
                    em.AccessRights = HMI.AccessRights.WRITEABLE;
                    em.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    em.Len = 1;
                    em.MinValue = 0.0;
                    em.MaxValue = 59.0;
                    em.BinaryFormat = true;
                    em.Base = 10;
                    em.Digits = 0;
                    em.RightAlign = false;
                    em.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 2;
                    group.AddNode(vars);
                }
            }
            else
            {
                // Yearly mode first lists the seven day-activation flags. Each reads bit n of the
                // byte at SetpointAddress + 224, showing ON for 0 and OFF for 1.
                for (int n = 0; n < 7; n++)
                {
                    vars = new VariablesNode();
                    var = new PanelVariable();
                    vars.Variables.Add(var);
                    BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID);
                    vars.String=pinname;
                    vars.Name=PinNames[n];
                    vars.AccessLevel=1;
                    BaseNode.Panel_SetSubCode(ref group.ID, (byte)DispBit[n]);
                    // Bit selects day n within the activation byte, so all seven rows share one
                    // address and differ only by bit.
                    var.Bit = n;
                    vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                    vars.Name=pinname;
                    vars.Export = true;
                    vars.String=DayNames[n];
                    var.AccessRights = HMI.AccessRights.WRITEABLE;
                    var.Code = plc.Code;
                    var.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                    var.Len = 1;
                    // SetpointAddress + 224 is the day-activation byte. The seven 32-byte day
                    // areas end at offset 223, and Parse keeps bit i of this byte for day i.
                    var.Address = SetpointAddress + 224;
                    var.ZeroText = "ON";
                    var.OneText = "OFF";
                    var.StartData = 24 - var.GetStandardEUDisplayString(var.Type).Length;
                    group.AddNode(vars);
                }
                // Eight band groups follow, one per band index n, each containing one row per day.
                // Their sub codes 245 + n run from 245 to 252 and fit in a byte.
                for (int n = 0; n < 8; n++)
                {
                    GroupNode subgroup = new GroupNode(Name);
                    BaseNode.Panel_SetPLCCode(ref subgroup.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref subgroup.ID, UniqueID + 16384);
                    BaseNode.Panel_SetSubCode(ref subgroup.ID, (byte)(245 + n));
                    subgroup.String="Fascia Oraria " + (n+1).ToString();
                    group.AddNode(subgroup);
                    for (int i = 0; i < 7; i++)
                    {
                        vars = new VariablesNode();
                        PanelVariable vh = new PanelVariable();
                        PanelVariable vm = new PanelVariable();
                        PanelVariable eh = new PanelVariable();
                        PanelVariable em = new PanelVariable();
                        vars.Variables.Add(vh);
                        vars.Variables.Add(vm);
                        vars.Variables.Add(eh);
                        vars.Variables.Add(em);
                        StringBuilder band = new StringBuilder(DayNames[i].PadRight(24, ' '));
                        band[14] = ':';
                        band[20] = ':';
                        vars.String=band.ToString();
                        vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                        BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID + 16384);
                        // Sub code n * 8 + i gives each (band, day) pair its own value from 0 to
                        // 62. For example, band 3 on day 2 is 26.
                        BaseNode.Panel_SetSubCode(ref vars.ID, (byte)(n * 8 + i));
                        vh.StartData=13;
                        vm.StartData=16;
                        eh.StartData=19;
                        em.StartData=22;
                        vh.Code = plc.Code;
                        vh.EUCode = 1;
                        vh.AccessRights = HMI.AccessRights.WRITEABLE;
                        vh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        vh.Len = 1;
                        vh.MinValue = 0.0;
                        vh.MaxValue = 23.0;
                        vh.BinaryFormat = true;
                        vh.Base = 10;
                        vh.Digits = 0;
                        // Day i owns the 32 bytes from i * 32, and band n sits at n * 4 inside it.
                        // Band 3 on day 2 covers +76 to +79, so this start hour reads +77.
                        vh.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (n * 4) + 1;

                        vm.Code = plc.Code;
                        vm.EUCode = 0;
                        vm.AccessRights = HMI.AccessRights.WRITEABLE;
                        vm.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        vm.Len = 1;
                        vm.MinValue = 0.0;
                        vm.MaxValue = 59.0;
                        vm.BinaryFormat = true;
                        vm.Base = 10;
                        vm.Digits = 0;
                        vm.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (n * 4) + 0;

                        eh.Code = plc.Code;
                        eh.EUCode = 1;
                        eh.AccessRights = HMI.AccessRights.WRITEABLE;
                        eh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        eh.Len = 1;
                        eh.MinValue = 0.0;
                        eh.MaxValue = 23.0;
                        eh.BinaryFormat = true;
                        eh.Base = 10;
                        eh.Digits = 0;
                        eh.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (n * 4) + 3;

                        em.Code = plc.Code;
                        em.EUCode = 0;
                        em.AccessRights = HMI.AccessRights.WRITEABLE;
                        em.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        em.Len = 1;
                        em.MinValue = 0.0;
                        em.MaxValue = 59.0;
                        em.BinaryFormat = true;
                        em.Base = 10;
                        em.Digits = 0;
                        em.Address = PrimitiveModule.SetpointsBufferAddress + (i * 8 * 4) + (n * 4) + 2;
                        subgroup.AddNode(vars);
                    }
                }
            }
            return group;
        }
        /// <summary>
        /// Genera il nodo di diagnostica da inserire nel pannello di diagnostica per dispositivi col display
        /// </summary>
        public override GroupNode GenerateNodeforDisplay(PLC plc)
        {
            // Builds the display panel tree used by the base class: a read-only status entry for
            // Y, then eight editable band rows in daily mode. In yearly mode it builds one
            // subgroup per day, each holding eight band rows and that day's activation entry.
            // Unlike GenerateNodeforDisplay2, grouping is by day rather than by band, every band
            // field uses cyclic and enter modes, and yearly band rows are exported only up to
            // PanelCompiler.CompilingPanel.PONOFFBands.
            GroupNode group = new GroupNode();
            // A non-empty Remark becomes the heading; otherwise the block Name is used.
            if (Remark!="")
                group.SetDisplayString(Remark, false);
            else
                group.String=Name;
            BaseNode.Panel_SetPLCCode(ref group.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref group.ID, UniqueID);
            BaseNode.Panel_SetSubCode(ref group.ID, 0);
            group.Category = BaseNode.Categories.PONOFF_NODE;
            VariablesNode vars;
            PanelVariable var;
            RalroVio.Controls.Pin pin;
            string pinname="";
            vars = new VariablesNode();
            var = new PanelVariable();
            vars.Variables.Add(var);
            BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID);
            pinname = "Y";
            BaseNode.Panel_SetSubCode(ref vars.ID, (byte)PONOFF_SUBIDS.CODE_Y);
            vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
            vars.Name=pinname;
            vars.String="Stato";
            vars.Export = true;
            var.AccessRights = HMI.AccessRights.READABLE;
            var.Code = plc.Code;
            // Sets the texts shown for 1 and 0 on output Y before FillDigitalNode completes the
            // entry from the pin.
            var.OneText = "Acceso";
            var.ZeroText = "Spento";
            var.RightAlign = true;
            pin = GetPin(pinname);
            FillDigitalNode(ref var, ref pin);
            var.StartData = 24 - var.GetStandardEUDisplayString(var.Type).Length;
            group.AddNode(vars);

            string[] DayNames = { 
                "Lunedi",
                "Martedi", 
                "Mercoledi", 
                "Giovedi", 
                "Venerdi", 
                "Sabato", 
                "Domenica"};
            string[] PinNames = { 
                "MonState", 
                "TueState", 
                "WenState", 
                "ThuState", 
                "FriState", 
                "SatState",
                "SunState"};
            int[] DispBit = { 
                (int)PONOFF_SUBIDS.CODE_MONDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_TUESDAY_STATE,
                (int)PONOFF_SUBIDS.CODE_WENESDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_THURSDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_FRIDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_SATURDAY_STATE, 
                (int)PONOFF_SUBIDS.CODE_SUNDAY_STATE };

            if (Daily)
            {
                for (int n = 0; n < 8; n++)
                {
                    vars = new VariablesNode();
                    // VariablesCompare is set to 1 on each band row, here and in the yearly loop
                    // below.
                    vars.VariablesCompare = 1;
                    PanelVariable vh = new PanelVariable();
                    PanelVariable vm = new PanelVariable();
                    PanelVariable eh = new PanelVariable();
                    PanelVariable em = new PanelVariable();
                    vars.AccessLevel=1;
                    vars.Variables.Add(vh);
                    vars.Variables.Add(vm);
                    vars.Variables.Add(eh);
                    vars.Variables.Add(em);
                    StringBuilder band = new StringBuilder(("Fascia " + (n + 1).ToString()).PadRight(24, ' '));
                    band[14] = ':';
                    band[20] = ':';
                    vars.String=band.ToString();
                    vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID + 16384);
                    BaseNode.Panel_SetSubCode(ref vars.ID, (byte)n);
                    // Cyclic and enter modes are set on all four fields of every band row in this
                    // method, in both modes.
                    vh.CyclicMode = true;
                    vm.CyclicMode = true;
                    eh.CyclicMode = true;
                    em.CyclicMode = true;
                    vh.EnterMode = true;
                    vm.EnterMode = true;
                    eh.EnterMode = true;
                    em.EnterMode = true;
                    vh.StartData=13;
                    vm.StartData=16;
                    eh.StartData=19;
                    em.StartData=22;
                    vh.Code = plc.Code;
                    vh.EUCode = 1;
                    vh.AccessRights = HMI.AccessRights.WRITEABLE;
                    vh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    vh.Len = 1;
                    vh.MinValue = 0.0;
                    vh.MaxValue = 23.0;
                    vh.BinaryFormat = true;
                    vh.Base = 10;
                    vh.Digits = 0;
                    vh.RightAlign = false;
                    // Same four-byte band layout as the other generators: +1 start hour, +0 start
                    // minute, +3 stop hour, +2 stop minute; band 7 starts at +28.
                    vh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 1;

                    vm.Code = plc.Code;
                    vm.EUCode = 0;
                    vm.AccessRights = HMI.AccessRights.WRITEABLE;
                    vm.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    vm.Len = 1;
                    vm.MinValue = 0.0;
                    vm.MaxValue = 59.0;
                    vm.BinaryFormat = true;
                    vm.Base = 10;
                    vm.Digits = 0;
                    vm.RightAlign = false;
                    vm.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 0;

                    eh.Code = plc.Code;
                    eh.EUCode = 1;
                    eh.AccessRights = HMI.AccessRights.WRITEABLE;
                    eh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    eh.Len = 1;
                    eh.MinValue = 0.0;
                    eh.MaxValue = 23.0;
                    eh.BinaryFormat = true;
                    eh.Base = 10;
                    eh.Digits = 0;
                    eh.RightAlign = false;
                    eh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 3;

                    em.Code = plc.Code;
                    em.EUCode = 0;
                    em.AccessRights = HMI.AccessRights.WRITEABLE;
                    em.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    em.Len = 1;
                    em.MinValue = 0.0;
                    em.MaxValue = 59.0;
                    em.BinaryFormat = true;
                    em.Base = 10;
                    em.Digits = 0;
                    em.RightAlign = false;
                    em.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 2;
                    group.AddNode(vars);
                }
            }
            else
            {
                // The outer loop is the day n and the inner loop the band i, the reverse of the
                // yearly branch in GenerateNodeforDisplay2. The day subgroups take sub codes 245
                // to 251.
                for (int n = 0; n < 7; n++)
                {
                    GroupNode subgroup = new GroupNode(Name);
                    BaseNode.Panel_SetPLCCode(ref subgroup.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref subgroup.ID, UniqueID + 16384);
                    BaseNode.Panel_SetSubCode(ref subgroup.ID, (byte)(245 + n));
                    subgroup.String=DayNames[n];
                    group.AddNode(subgroup);
                    for (int i = 0; i < 8; i++)
                    {
                        vars = new VariablesNode();
                        vars.VariablesCompare = 1;
                        vars.AccessLevel=1;
                        // A band is exported only when its index is below the compiling panel's
                        // PONOFFBands. With a value of 2, bands 0 and 1 are exported, and bands 2
                        // to 7 are still built but not exported.
                        if (i < PanelCompiler.CompilingPanel.PONOFFBands)
                            vars.Export = true;
                        else
                            vars.Export = false;
                        PanelVariable vh = new PanelVariable();
                        PanelVariable vm = new PanelVariable();
                        PanelVariable eh = new PanelVariable();
                        PanelVariable em = new PanelVariable();
                        vars.Variables.Add(vh);
                        vars.Variables.Add(vm);
                        vars.Variables.Add(eh);
                        vars.Variables.Add(em);
                        StringBuilder band = new StringBuilder(("Fascia " + (i + 1).ToString()).PadRight(24, ' '));
                        band[14] = ':';
                        band[20] = ':';
                        vars.String=band.ToString();
                        vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                        BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID + 16384);
                        // Sub code i * 8 + n for band i and day n gives the same value
                        // GenerateNodeforDisplay2 assigns to that band and day. Band 3 on day 2 is
                        // 26 in both.
                        BaseNode.Panel_SetSubCode(ref vars.ID, (byte)(i * 8 + n));
                        vh.CyclicMode = true;
                        vm.CyclicMode = true;
                        eh.CyclicMode = true;
                        em.CyclicMode = true;
                        vh.EnterMode = true;
                        vm.EnterMode = true;
                        eh.EnterMode = true;
                        em.EnterMode = true;
                        vh.StartData=13;
                        vm.StartData=16;
                        eh.StartData=19;
                        em.StartData=22;
                        vh.Code = plc.Code;
                        vh.EUCode = 1;
                        vh.AccessRights = HMI.AccessRights.WRITEABLE;
                        vh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        vh.Len = 1;
                        vh.MinValue = 0.0;
                        vh.MaxValue = 23.0;
                        vh.BinaryFormat = true;
                        vh.Base = 10;
                        vh.Digits = 0;
                        // The address is day n times 32 plus band i times 4, the layout Parse
                        // writes. Day 2 band 1 starts at +68, so this start hour reads +69.
                        vh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 8 * 4) + (i * 4) + 1;

                        vm.Code = plc.Code;
                        vm.EUCode = 0;
                        vm.AccessRights = HMI.AccessRights.WRITEABLE;
                        vm.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        vm.Len = 1;
                        vm.MinValue = 0.0;
                        vm.MaxValue = 59.0;
                        vm.BinaryFormat = true;
                        vm.Base = 10;
                        vm.Digits = 0;
                        vm.Address = PrimitiveModule.SetpointsBufferAddress + (n * 8 * 4) + (i * 4) + 0;

                        eh.Code = plc.Code;
                        eh.EUCode = 1;
                        eh.AccessRights = HMI.AccessRights.WRITEABLE;
                        eh.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        eh.Len = 1;
                        eh.MinValue = 0.0;
                        eh.MaxValue = 23.0;
                        eh.BinaryFormat = true;
                        eh.Base = 10;
                        eh.Digits = 0;
                        eh.Address = PrimitiveModule.SetpointsBufferAddress + (n * 8 * 4) + (i * 4) + 3;

                        em.Code = plc.Code;
                        em.EUCode = 0;
                        em.AccessRights = HMI.AccessRights.WRITEABLE;
                        em.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        em.Len = 1;
                        em.MinValue = 0.0;
                        em.MaxValue = 59.0;
                        em.BinaryFormat = true;
                        em.Base = 10;
                        em.Digits = 0;
                        em.Address = PrimitiveModule.SetpointsBufferAddress + (n * 8 * 4) + (i * 4) + 2;
                        subgroup.AddNode(vars);
                    }
                    // Each day subgroup ends with that day's activation entry, which reads bit n
                    // of the byte at SetpointAddress + 224. Its texts are SI for 0 and NO for 1.
                    vars = new VariablesNode();
                    var = new PanelVariable();
                    vars.Variables.Add(var);
                    BaseNode.Panel_SetPLCCode(ref vars.ID, plc.UniqueID);
                    BaseNode.Panel_SetBlockCode(ref vars.ID, UniqueID);
                    vars.String=pinname;
                    vars.Name=PinNames[n];
                    BaseNode.Panel_SetSubCode(ref vars.ID, (byte)DispBit[n]);
                    var.Bit = n;
                    vars.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                    vars.Name=pinname;
                    vars.Export = true;
                    vars.String="Disattiva Giorno";
                    var.AccessRights = HMI.AccessRights.WRITEABLE;
                    var.Code = plc.Code;
                    var.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                    var.Len = 1;
                    var.Address = SetpointAddress + 224;
                    var.ZeroText = "SI";
                    var.OneText = "NO";
                    var.StartData = 24 - var.GetStandardEUDisplayString(var.Type).Length;
                    subgroup.AddNode(vars);
                }
            }
            return group;
        }
        /// <summary>
        /// Genera il nodo HMI basato sul tipo di pannello passato come parametro
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            // Display exports go to GenerateHMINode2. Every other export type goes to
            // GenerateHMINode1 along with the page flag.
            if (type == HMI.ExportTypes.DISPLAY)
                return GenerateHMINode2(plc);
            return GenerateHMINode1(plc, page);
        }
        /// <summary>
        /// GenerateHMINode per PL600
        /// </summary>
        public HMINodeGroup GenerateHMINode2(PLC plc)
        {
            // Builds the HMI tree for display exports, starting with the Y output. In daily mode
            // it adds eight band aggregations. In yearly mode it adds seven day-activation flags,
            // 56 band aggregations (eight per day), twelve groups of two special dates and five
            // holiday ranges. Only the first two bands, the first two special-date groups and the
            // first holiday range are exported. Addresses are
            // PrimitiveModule.SetpointsBufferAddress plus the offsets Parse uses.
            HMIAnalogNode anode;
            HMINodeGroup group = new HMINodeGroup(Name);
            HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref group.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
            group.Category = HMI.Categories.PONOFF_NODE;
            group.Syncronize = true;
            group.DisplayString = HMI.CreateDisplayString(Name, Name, HMINode.DisplayViewTypes.ITEMLIST);
            // The sampling time is fifty times the owning program's scheduling period in
            // milliseconds, so a 20 ms period gives 1000. Diagram.Parent must be a Program, or the
            // cast throws InvalidCastException.
            int scantime=((Program)(Diagram.Parent)).SchedulingMilliseconds()*50;

            // Info gives the consumer the layout: 0 for daily, 1 for yearly. The if/else below
            // always replaces this first assignment.
            group.Info = "0";
            if (Daily)
                group.Info = "0";
            else
                group.Info = "1";
            HMIDigitalNode node;
            RalroVio.Controls.Pin pin = GetPin("Y");
            node = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_Y);
            node.Export = true;
            node.Name = "Y";
            node.AccessRights = HMI.AccessRights.READABLE;
            node.Remark = Remark;
            node.SamplingTime=scantime;
            node.Code = plc.Code;
            node.DisplayString = node.Name;
            FillDigitalNode(ref node, ref pin);
            node.OneText = "ON";
            node.ZeroText = "OFF";
            group.AddNode(node);
            // StartData1 right-aligns the value on a 20-column line, so a 3-character text starts
            // at 17. It is computed after the ON/OFF texts are set and the node is added.
            node.StartData1 = 20 - node.GetStandardDisplayString().Length;

            bool bexport=true;

            if (Daily)
            {
                for (int n = 0; n < 8; n++)
                {
                    // Only bands 0 and 1 are exported; bands 2 to 7 are created with Export false.
                    if (n<2)
                        bexport=true;
                    else
                        bexport=false;
                    HMINodeGroup gband = new HMINodeGroup(string.Format("F{0}",n+1));
                    HMINode.HMIID_SetPLCCode(ref gband.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref gband.HMIID, UniqueID + 16384);
                    HMINode.HMIID_SetSubCode(ref gband.HMIID, (byte)n);
                    group.AddNode(gband);
                    gband.Export=bexport;
                    // The aggregation shows the four values inside the label "F1   :     :" at
                    // columns 4, 7, 10 and 13.
                    gband.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    gband.DisplayString = "F" + (n + 1).ToString() + "   :     :";
                    gband.StartData1 = 4;
                    gband.StartData2 = 7;
                    gband.StartData3 = 10;
                    gband.StartData4 = 13;

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                    // The sub code bases 20, 134, 78 and 190 equal CODE_F1_MON_HH_START,
                    // CODE_F1_MON_MM_START, CODE_F1_MON_HH_STOP and CODE_F1_MON_MM_STOP. In yearly
                    // mode each adds n + i * 8, giving the separate ranges 20-75, 134-189, 78-133
                    // and 190-245.
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(20 + n));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_HH_Start",n+1);
                    anode.Remark= App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 3;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 23;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    // The start hour is at +1 within band n's four bytes, as in the display
                    // panels, so band 5 reads +21.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 1;
                    anode.SamplingTime = scantime;
                    gband.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(134 + n));
                    anode.Export = bexport;
                    anode.Name =string.Format("F{0}_MM_Start",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 2;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 59;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.SamplingTime = scantime;
                    // 4 * n + 0 is the start minute, the first byte of the band.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (4 * n) + 0;
                    anode.SamplingTime = scantime;
                    gband.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(78 + n));
                    anode.Export = bexport;
                    anode.Name =string.Format("F{0}_HH_Stop",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 3;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 23;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    // The stop hour is the last byte of the band, so band 7 reads +31, the final
                    // byte of a 32-byte daily area.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 3;
                    anode.SamplingTime = scantime;
                    gband.AddNode(anode);

                    anode = new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(190 + n));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_MM_Stop",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                    anode.Code = plc.Code;
                    anode.eucode = 2;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 59;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress + (n * 4) + 2;
                    anode.SamplingTime = scantime;
                    anode.SamplingTime = scantime;
                    gband.AddNode(anode);
                }
            }
            else
            {
                // The yearly branch first adds seven read-write flags with sub codes 10 to 16,
                // equal to CODE_MONDAY_STATE through CODE_SUNDAY_STATE. Each reads bit i of the
                // activation byte.
                string[] daynames={"Lun","Mar","Mer","Gio","Ven","Sab","Dom"}; 
                for (int i = 0; i < 7; i++)
                {
                    node = new HMIDigitalNode();
                    HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                    HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)(10 + i));
                    node.Export = true;
                    node.Name = daynames[i];
                    node.AccessRights = HMI.AccessRights.READWRITE;
                    node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                    node.SamplingTime=scantime;
                    node.Code = plc.Code;
                    node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                    node.Len = 1;
                    node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                    node.Address = SetpointAddress + 224; //224: Offset di attivazione
                    node.Bit = i;
                    node.ZeroText = "OFF";
                    node.OneText = "ON";
                    node.DisplayString = daynames[i];
                    group.AddNode(node);
                    node.StartData1 = 20 - node.GetStandardDisplayString().Length;
                }
                // Band aggregations are created day by day, eight per day. Export depends only on
                // the band index, so bands 0 and 1 of each of the seven days are exported.
                for (int i = 0; i < 7; i++)
                {
                    for (int n = 0; n < 8; n++)
                    {
                        if (n<2)
                            bexport=true;
                        else
                            bexport=false;
                        HMINodeGroup gband = new HMINodeGroup(string.Format("F{0} {1}", n + 1, daynames[i]));
                        HMINode.HMIID_SetPLCCode(ref gband.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref gband.HMIID, UniqueID + 16384);
                        // The group sub code n + i * 8 under block UniqueID + 16384 runs from 0 to
                        // 55; day 6 band 7 is 55.
                        HMINode.HMIID_SetSubCode(ref gband.HMIID, (byte)(n + (i * 8)));
                        group.AddNode(gband);
                        gband.Export=bexport;
                        gband.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                        gband.DisplayString = "F" + (n + 1).ToString() + " " + daynames[i] + "    :     :";
                        // The day abbreviation lengthens the label, so the value columns shift to
                        // 9, 12, 15 and 18.
                        gband.StartData1 = 9;
                        gband.StartData2 = 12;
                        gband.StartData3 = 15;
                        gband.StartData4 = 18;

                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(20 + n + (i * 8)));
                        anode.Export = bexport;
                        anode.Name = string.Format("F{0}_HH_Start",n+1);
                        anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 3;
                        anode.AccessRights = HMI.AccessRights.READWRITE;
                        anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0;
                        anode.MaxValue = 23;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0f;
                        // The address is day i's 32-byte area plus band n's 4 bytes, so the start
                        // hour of day 1 band 0 is +33.
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (8 * 4) * i + (n * 4) + 1;
                        anode.SamplingTime = scantime;
                        gband.AddNode(anode);

                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(134 + n + (i * 8)));
                        anode.Export = bexport;
                        anode.Name = string.Format("F{0}_MM_Start", n + 1);
                        anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 2;
                        anode.AccessRights = HMI.AccessRights.READWRITE;
                        anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0;
                        anode.MaxValue = 59;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0f;
                        anode.SamplingTime = scantime;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (8 * 4) * i + (n * 4) + 0;
                        anode.SamplingTime = scantime;
                        gband.AddNode(anode);

                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(78 + n + (i * 8)));
                        anode.Export = bexport;
                        anode.Name = string.Format("F{0}_HH_Stop",n+1);
                        anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 3;
                        anode.AccessRights = HMI.AccessRights.READWRITE;
                        anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0;
                        anode.MaxValue = 23;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0f;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (8 * 4) * i + (n * 4) + 3;
                        anode.SamplingTime = scantime;
                        gband.AddNode(anode);

                        anode = new HMIAnalogNode();
                        HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                        HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                        HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(190 + n + (i * 8)));
                        anode.Export = bexport;
                        anode.Name = string.Format("F{0}_MM_Stop",n+1);
                        anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                        anode.Code = plc.Code;
                        anode.eucode = 2;
                        anode.AccessRights = HMI.AccessRights.READWRITE;
                        anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                        anode.Len = 1;
                        anode.EU = "";
                        anode.MinValue = 0;
                        anode.MaxValue = 59;
                        anode.Formula = "";
                        anode.InvFormula = "";
                        anode.Digits = 0;
                        anode.Deadband = 0f;
                        anode.Address = PrimitiveModule.SetpointsBufferAddress + (8 * 4) * i + (n * 4) + 2;
                        anode.SamplingTime = scantime;
                        anode.SamplingTime = scantime;
                        gband.AddNode(anode);
                    }
                }
                // Special dates are shown two per group, with n stepping 0, 2, ..., 22 for twelve
                // groups. Only n = 0 and n = 2 (dates 1 to 4) are exported. Group sub codes are n
                // + 80, from 80 to 102.
                for(int n=0;n<24;n+=2)
                {
                    if(n<4)
                        bexport=true;
                    else
                        bexport=false;
                    HMINodeGroup gfest=new HMINodeGroup(string.Format("Day{0}_{1}",n+1,n+2));
                    HMINode.HMIID_SetPLCCode(ref gfest.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref gfest.HMIID, UniqueID + 16384);
                    HMINode.HMIID_SetSubCode(ref gfest.HMIID, (byte)(n+80));
                    group.AddNode(gfest);
                    gfest.Export=bexport;
                    gfest.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    // The label looks like "D01   -   D02   -" with numbers padded to two digits.
                    // The first date's day and month sit at columns 5 and 8, the second's at 15
                    // and 18.
                    gfest.DisplayString = "D" + (n + 1).ToString().PadLeft(2, '0') + "   -   D" + (n + 2).ToString().PadLeft(2, '0') + "   -";
                    gfest.StartData1 = 5;
                    gfest.StartData2 = 8;
                    gfest.StartData3 = 15;
                    gfest.StartData4 = 18;

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    // Date value nodes use block code UniqueID + 0x6000 with sub codes n * 4 +
                    // 0..3, covering 0 to 91. The holiday values below use 144 to 163 under the
                    // same block code, so the two sets do not collide.
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((n*4)+0));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Day",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    // Day is bounded 0..31 and month, below, 0..12. A stored 0 is allowed, and the
                    // writing Parse treats it as an unused entry that ends the list.
                    anode.MinValue = 0;
                    anode.MaxValue = 31;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    // Special date k is stored as day then month at 225 + 2 * k, matching Parse.
                    // For the group at n = 4, date 5 uses +233/+234 and date 6 uses +235/+236.
                    anode.Address =PrimitiveModule.SetpointsBufferAddress+225 + (n * 2) + 0;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((n*4)+1));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Month",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 12;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.SamplingTime = scantime;
                    anode.Address =PrimitiveModule.SetpointsBufferAddress+225 + (n * 2) + 1;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((n*4)+2));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Day",n+2);
                    anode.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 31;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.Address =PrimitiveModule.SetpointsBufferAddress+225 + (n * 2) + 2;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)((n*4)+3));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Month",n+2);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 12;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.SamplingTime = scantime;
                    anode.Address =PrimitiveModule.SetpointsBufferAddress+225 + (n * 2) + 3;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);
                }

                // Five holiday ranges, one group each, with sub codes 0x80 + n from 128 to 132.
                // Only the first range is exported.
                for(int n=0;n<5;n++)
                {
                    if(n<1)
                        bexport=true;
                    else
                        bexport=false;
                    HMINodeGroup gfest=new HMINodeGroup(string.Format("Holiday{0}",n+1));
                    HMINode.HMIID_SetPLCCode(ref gfest.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref gfest.HMIID, UniqueID + 16384);
                    HMINode.HMIID_SetSubCode(ref gfest.HMIID, (byte)(n+0x80));
                    group.AddNode(gfest);
                    gfest.Export=bexport;
                    gfest.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION;
                    // The label "Int1   -   to   -" places the start day and month at columns 6
                    // and 9 and the stop day and month at 15 and 18.
                    gfest.DisplayString = "Int" + (n + 1).ToString() + "   -   to   -";
                    gfest.StartData1 = 6;
                    gfest.StartData2 = 9;
                    gfest.StartData3 = 15;
                    gfest.StartData4 = 18;

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(144+(n*4)+0));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Day",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 31;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    // Range n occupies four bytes from 273 + n * 4: start day, start month, stop
                    // day, stop month. Range 4 ends at 292, the last byte of the 293-byte yearly
                    // buffer.
                    anode.Address = PrimitiveModule.SetpointsBufferAddress+273 + (n * 4) + 0;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(144+(n*4)+1));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Month",n+1);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 12;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.SamplingTime = scantime;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress+273 + (n * 4) + 1;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(144+(n*4)+2));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Day",n+2);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 4;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 31;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress+273 + (n * 4) + 2;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);

                    anode=new HMIAnalogNode();
                    HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                    HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID+0x6000);
                    HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)(144+(n*4)+3));
                    anode.Export = bexport;
                    anode.Name = string.Format("F{0}_Month",n+2);
                    anode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                    anode.Code = plc.Code;
                    anode.eucode = 5;
                    anode.AccessRights = HMI.AccessRights.READWRITE;
                    anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                    anode.Len = 1;
                    anode.EU = "";
                    anode.MinValue = 0;
                    anode.MaxValue = 12;
                    anode.Formula = "";
                    anode.InvFormula = "";
                    anode.Digits = 0;
                    anode.Deadband = 0f;
                    anode.SamplingTime = scantime;
                    anode.Address = PrimitiveModule.SetpointsBufferAddress+273 + (n * 4) + 3;
                    anode.SamplingTime = scantime;
                    gfest.AddNode(anode);
                }
            }

            // The heading is reset here from Remark, falling back to Name when Remark is empty,
            // and replaces the display string set at the start.
            group.Remark = Remark;
            if (group.Remark=="")
                group.SetDisplayString(group.Name, false);
            else
                group.SetDisplayString(group.Remark, false);
            return group;
        }
        /// <summary>
        /// GenerateHMINode per le esportazioni diverse dal display
        /// </summary>
        public HMINodeGroup GenerateHMINode1(PLC plc, bool page)
        {
            // Builds the HMI tree for non-display exports, exposing whole buffers rather than one
            // node per field. It adds a Program buffer at SetpointAddress (32 bytes daily, 224
            // yearly). In yearly mode it also adds a DayStatus byte, seven per-day 32-byte
            // buffers, seven day-state bits, a 48-byte festivity buffer and a 20-byte holiday
            // buffer. A XAML template chosen by mode and Remark is attached, and the final loop
            // sets each child's text and start column from the page flag.
            HMINodeGroup group = new HMINodeGroup(Name);
            HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref group.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
            group.Category = HMI.Categories.PONOFF_NODE;
            group.Syncronize = true;
            int scantime=((Program)(Diagram.Parent)).SchedulingMilliseconds()*50;

            group.Info = "0";
            if (Daily)
                group.Info = "0";
            else
                group.Info = "1";
            if (Daily)
            {
                // The template type follows the mode, and Remark is passed through to the
                // template.
                group.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.ONOFFDAILY_PARAMETRIZED, Remark);
            }
            else
            {
                group.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.ONOFFYEAR_PARAMETRIZED, Remark);
            }
            HMIDigitalNode node;
            RalroVio.Controls.Pin pin = GetPin("Y");
            node = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_Y);
            node.Export = true;
            node.Name = "Y";
            node.AccessRights = HMI.AccessRights.READABLE;
            node.Remark = Remark;
            node.SamplingTime=scantime;
            node.Code = plc.Code;
            FillDigitalNode(ref node, ref pin);
            // The Y node gets its XAML from FillBlockDigitalNodeXaml with the export type fixed to
            // OPC_DATABASETELE.
            FillBlockDigitalNodeXaml( node, HMI.ExportTypes.OPC_DATABASETELE, this);
            group.AddNode(node);
            if (Daily)
            {
                HMIBufferNode bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_ALL);
                bufnode.Export = true;
                bufnode.Name = "Program";
                // The daily Program buffer is 32 bytes, eight bands of four, equal to
                // SETPOINTS_BUFFER_DAILY. Buffer nodes here are sampled every 10000 ms rather than
                // at scantime.
                bufnode.Len = 32;
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark = "";
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                // The Program buffers start at SetpointAddress, read from configuration bytes 9 to
                // 11, whereas GenerateHMINode2 uses PrimitiveModule.SetpointsBufferAddress.
                bufnode.Address = SetpointAddress;
                group.AddNode(bufnode);
            }
            else
            {
                HMIBufferNode bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_ALL);
                bufnode.Export = true;
                bufnode.Name = "Program";
                // The yearly Program buffer covers only the seven day areas, 7 * 32 = 224 bytes.
                // The activation byte and the date tables after it have their own nodes.
                bufnode.Len = 224;
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark = "";
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress;
                group.AddNode(bufnode);
                HMIAnalogNode anode = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref anode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref anode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref anode.HMIID, (byte)PONOFF_SUBIDS.CODE_DAY_STATES);
                anode.Export = true;
                anode.Name = "DayStatus";
                anode.Len = 1;
                anode.AccessRights = HMI.AccessRights.READWRITE;
                anode.Remark = "";
                anode.Code = plc.Code;
                anode.Type = RalroVio.Controls.Pin.Types.INTEGER;
                anode.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
                anode.SamplingTime=10000;
                anode.MinValue=0;
                anode.MaxValue=255;
                // A byte value from 0 to 255 whose bits 0 to 6 are the per-day flags, also exposed
                // one by one further down.
                anode.Address = SetpointAddress + 224; //224: Offset di attivazione
                group.AddNode(anode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_MONDAY);
                bufnode.Export = true;
                bufnode.Name = "Monday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                // The per-day buffers expose the same bytes as Program in 32-byte slices. Day k
                // starts at SetpointAddress + 32 * k, so the Sunday slice runs from +192 to +223.
                bufnode.Address = SetpointAddress;
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_TUESDAY);
                bufnode.Export = true;
                bufnode.Name = "Tuesday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + SETPOINTS_BUFFER_DAILY;
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_WENESDAY);
                bufnode.Export = true;
                bufnode.Name = "Wednesday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + (SETPOINTS_BUFFER_DAILY * 2);
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_THURSDAY);
                bufnode.Export = true;
                bufnode.Name = "Thursday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + ((SETPOINTS_BUFFER_DAILY * 3));
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_FRIDAY);
                bufnode.Export = true;
                bufnode.Name = "Friday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + ((SETPOINTS_BUFFER_DAILY * 4));
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_SATURDAY);
                bufnode.Export = true;
                bufnode.Name = "Saturday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + ((SETPOINTS_BUFFER_DAILY * 5));
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_SUNDAY);
                bufnode.Export = true;
                bufnode.Name = "Sunday";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.Address = SetpointAddress + ((SETPOINTS_BUFFER_DAILY * 6));
                bufnode.Len = SETPOINTS_BUFFER_DAILY;
                group.AddNode(bufnode);
                // Seven boolean views of the activation byte, from bit 0 for Monday to bit 6 for
                // Sunday, with the same OFF/ON texts as the display export.
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_MONDAY_STATE);
                node.Export = true;
                node.Name = "MonState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 0;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_TUESDAY_STATE);
                node.Export = true;
                node.Name = "TueState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 1;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_WENESDAY_STATE);
                node.Export = true;
                node.Name = "WedState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 2;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_THURSDAY_STATE);
                node.Export = true;
                node.Name = "ThuState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 3;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_FRIDAY_STATE);
                node.Export = true;
                node.Name = "FriState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 4;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_SATURDAY_STATE);
                node.Export = true;
                node.Name = "SatState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 5;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)PONOFF_SUBIDS.CODE_SUNDAY_STATE);
                node.Export = true;
                node.Name = "SunState";
                node.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
                node.AccessRights = HMI.AccessRights.READWRITE;
                node.Code = plc.Code;
                node.Type = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Len = 1;
                node.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
                node.Address = SetpointAddress + 224; //224: Offset di attivazione
                node.Bit = 6;
                node.ZeroText = "OFF";
                node.OneText = "ON";
                node.SamplingTime=10000;
                group.AddNode(node);
                node = new HMIDigitalNode();
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_FESTIVITY);
                bufnode.Export = true;
                bufnode.Name = "Festivities";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                // The festivity buffer holds 24 dates of two bytes from offset 225, which is 48
                // bytes ending at 272, just before the holiday table.
                bufnode.Address = SetpointAddress + 225;
                bufnode.Len = 24 * 2;
                group.AddNode(bufnode);
                bufnode = new HMIBufferNode();
                HMINode.HMIID_SetPLCCode(ref bufnode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref bufnode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref bufnode.HMIID, (byte)PONOFF_SUBIDS.CODE_HOLIDAY);
                bufnode.Export = true;
                bufnode.Name = "Holidays";
                bufnode.AccessRights = HMI.AccessRights.READWRITE;
                bufnode.Remark=App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
                bufnode.SamplingTime=10000;
                bufnode.Code = plc.Code;
                bufnode.Type = RalroVio.Controls.Pin.Types.BUFFER;
                bufnode.CanonicalType = RalroVio.Controls.Pin.Types.BUFFER;
                // The holiday buffer holds five ranges of four bytes from 273, which is 20 bytes
                // ending at 292.
                bufnode.Address = SetpointAddress + 273;
                bufnode.Len = 20;
                group.AddNode(bufnode);
            }

            group.Remark = Remark;
            if (group.Remark == "")
                group.SetDisplayString(group.Name, page);
            else
                group.SetDisplayString(group.Remark, page);

            // GetStandardDisplayString is read before DisplayString is replaced by the node name.
            // The start column is 40 minus that length on a page, or 20 minus it otherwise, so a
            // 6-character string gives 34 or 14.
            foreach (HMINode child in group.Nodes)
            {
                string safemes = child.GetStandardDisplayString();
                child.DisplayString = child.Name;
                if (page)
                    child.StartData1 = 40 - safemes.Length;
                else
                    child.StartData1 = 20 - safemes.Length;
            }
            return group;
        }
        /// <summary>
        /// Create a new block, along with all his pins
        /// </summary>
        public static POnOffBlock CreateForLibrary(bool daily)
        {
            // Makes a ready-to-use block with one boolean output pin Y, the chosen mode and a
            // default program. The program has band 0 from 00:00 to 23:59 with the day active, on
            // day 0 only in daily mode or on all seven days otherwise. Daily must be set before
            // Parse runs, because its setter allocates DefaultSetpointBuffer at the size Parse
            // writes into, and Parse indexes 224 and above in yearly mode.
            POnOffBlock newBlock = new POnOffBlock();
            newBlock.Pins = new ArrayList();
            newBlock.Pins.Clear();
            newBlock.Name = "P?";
            newBlock.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.BOOLEAN, true, 1, 2, RalroVio.Controls.Pin.PinType.OUT));
            newBlock.Daily = daily;
            OnOffProgram p = new OnOffProgram();
            // Daily mode fills only row 0; yearly mode fills rows 0 to 6.
            for (int i = 0; i < (newBlock.Daily ? 1 : 7); i++)
            {
                p.StartTime[i, 0].Hours = 0;
                p.StartTime[i, 0].Minutes = 0;
                p.StopTime[i, 0].Hours = 23;
                p.StopTime[i, 0].Minutes = 59;
                p.Active[i] = true;
            }
            // For each filled day the buffer gets bytes 0, 0, 59, 23 for 00:00 to 23:59. Band 1 is
            // all zero, so Parse moves on to the next day's area at the following multiple of 32.
            Parse(ref newBlock.PrimitiveModule.DefaultSetpointBuffer, p, newBlock.Daily);
            newBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.RECT;
            return newBlock;
        }
        /// <summary>
        /// Sub codes for HMI and panel IDs, counting up from CODE_Y = 1. The day buffers are 2 to
        /// 8, CODE_DAY_STATES is 9, the day-state bits are 10 to 16, then CODE_HOLIDAY 17,
        /// CODE_FESTIVITY 18 and CODE_ALL 19. The last four members give the bases 20, 78, 134 and
        /// 190 used for per-band nodes in GenerateHMINode2.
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
            CODE_DAY_STATES, //9
            CODE_MONDAY_STATE,
            CODE_TUESDAY_STATE,
            CODE_WENESDAY_STATE,
            CODE_THURSDAY_STATE,
            CODE_FRIDAY_STATE,
            CODE_SATURDAY_STATE,
            CODE_SUNDAY_STATE, //16
            CODE_HOLIDAY,
            CODE_FESTIVITY,
            CODE_ALL,
            CODE_F1_MON_HH_START=0x014,
            CODE_F1_MON_HH_STOP=0x04e,
            CODE_F1_MON_MM_START=0x086,
            CODE_F1_MON_MM_STOP=0x0be
        }
        /// <summary>
        /// AnalyzePinAndFillCfgBuffer
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Copies the Y pin's placement into the configuration buffer: its absolute address
            // into bytes 12 to 14 and a one-hot bit mask into byte 15. It also sets bit 1 of byte
            // 8 when the pin shape is INOtted. Bit 0 of byte 8, the mode flag, is left as it was.
            QuantumTime = 0;
            RalroVio.Controls.Pin Y = GetPin("Y");
            AddressY = Y.AbsoluteAddress;
            MaskY = Y.Bit;
            NegateY = Y.Shape == RalroVio.Controls.Pin.PinType.INOtted;
        }

        public static void Parse(ref byte[] buffer, OnOffProgram p, bool daily)
        {
            // Serialises a program into the setpoint buffer, which must already match the mode: 32
            // bytes daily, at least 293 yearly. The buffer is zeroed first, so bytes not written
            // read as 0. Each day's bands are packed four bytes each from day * 32, and the first
            // band whose start and stop are both 00:00 ends that day. In yearly mode the
            // activation bits go to byte 224, special dates from 225 and holiday ranges from 273.
            int fill = 0;
            bool bnull = false;
            Array.Clear(buffer, 0, buffer.Length);
            // p.Days is overwritten here, so the caller's value does not matter. Byte 224 is
            // written only in yearly mode because the daily buffer ends at index 31.
            if (daily)
                p.Days = 1;
            else
            {
                buffer[224] = 0;
                p.Days = 7;
            }
            for (int i = 0; i < p.Days; i++)
            {
                if (p.Days == 7)
                {
                    // Day i maps to bit i, so active days 0, 2 and 4 give 0b00010101 = 0x15.
                    if (p.Active[i])
                        buffer[224] |= (byte)(1 << i);
                    else
                        buffer[224] &= (byte)~(1 << i);
                }
                for (int n = 0; n < 8; n++)
                {
                    if (p.StartTime[i, n].Hours == 0 &&
                        p.StartTime[i, n].Minutes == 0 &&
                        p.StopTime[i, n].Hours == 0 &&
                        p.StopTime[i, n].Minutes == 0)
                    {
                        if (bnull)
                            buffer[fill] = 0xff;
                        // Jumping to (i + 1) * 32 skips the rest of this day's area, which
                        // Array.Clear has already zeroed. With two bands on day 1, bytes 32 to 39
                        // are written and the next day starts at 64.
                        fill = (i + 1) * SETPOINTS_BUFFER_DAILY;
                        break;
                    }
                    else
                    {
                        // Minutes are written before hours for each time, so 08:15 to 12:30
                        // becomes 15, 8, 30, 12. When all eight bands are used, fill reaches the
                        // next day's start without the jump.
                        buffer[fill++] = p.StartTime[i, n].Minutes;
                        buffer[fill++] = p.StartTime[i, n].Hours;
                        buffer[fill++] = p.StopTime[i, n].Minutes;
                        buffer[fill++] = p.StopTime[i, n].Hours;
                    }
                }
            }
            if (!daily)
            {
                fill = 225; //Data fascie festività
                for (int n = 0; n < 24; n++)
                {
                    // An entry with month or day 0 gets a single 0xff marker and ends the list.
                    // When all 24 dates are set there is no marker, and the table runs from 225 to
                    // 272.
                    if (p.SpecialDate[n].Month == 0 || p.SpecialDate[n].Day == 0)
                    {
                        buffer[fill++] = 0xff;
                        break;
                    }
                    else
                    {
                        buffer[fill++] = (byte)p.SpecialDate[n].Day;
                        buffer[fill++] = (byte)p.SpecialDate[n].Month;
                    }
                }
                fill = 273; //Data Inizio/Fine vacanze
                for (int n = 0; n < 5; n++)
                {
                    // Only the start date decides whether the list ends; the stop date is copied
                    // as it is.
                    if (p.StartDate[n].Month == 0 || p.StartDate[n].Day == 0)
                    {
                        buffer[fill++] = 0xff;
                        break;
                    }
                    else
                    {
                        buffer[fill++] = (byte)p.StartDate[n].Day;
                        buffer[fill++] = (byte)p.StartDate[n].Month;
                        buffer[fill++] = (byte)p.StopDate[n].Day;
                        buffer[fill++] = (byte)p.StopDate[n].Month;
                    }
                }

            }
        }

        public static OnOffProgram Parse(byte[] buffer, bool daily)
        {
            // Rebuilds an OnOffProgram from a setpoint buffer in the same layout. For each day it
            // reads four-byte bands from day * 32 until it has read eight or meets a 0xff byte,
            // then moves to the next day's area. Yearly mode also reads activation bits from byte
            // 224, up to 24 special dates from 225 and up to 5 ranges from 273, each list stopping
            // at 0xff. A zero band is not a stop condition here, so it is read like any other.
            int fill,n, i;
            byte onm, onh, offm, offh;
            OnOffProgram p = new OnOffProgram();
            if (daily)
                p.Days = 1;
            else
                p.Days = 7;
            fill = 0;
            n = 0;
            for (int j = 0; j < p.Days; j++)
            {
                if (p.Days == 7)
                {
                    // Bit j of byte 224 sets Active[j], so 0x15 marks days 0, 2 and 4 active.
                    if ((buffer[224] & (1 << j)) == (1 << j))
                        p.Active[j] = true;
                    else
                        p.Active[j] = false;
                }
                n = 0;
                i = 0;
                // n counts the bytes read in this day's area, so the loop stops after 32 bytes
                // (eight bands) before testing the next day's first byte. In a 32-byte daily
                // buffer this keeps the index within 0 to 31.
                while (n < SETPOINTS_BUFFER_DAILY && buffer[fill] != 0xff)
                {
                    onm = buffer[fill++];
                    onh = buffer[fill++];
                    offm = buffer[fill++];
                    offh = buffer[fill++];
                    i++;
                    // MaxBands grows by one whenever this day's band count passes the highest
                    // count seen so far, so it ends as the maximum over all days.
                    if (i > p.MaxBands)
                        p.MaxBands++;
                    p.StartTime[j, i - 1].Hours = onh;
                    p.StartTime[j, i - 1].Minutes = onm;
                    p.StopTime[j, i - 1].Hours = offh;
                    p.StopTime[j, i - 1].Minutes = offm;
                    n += 4;
                }
                // Realigns to the next day's start no matter how many bands were read.
                fill = (j + 1) * SETPOINTS_BUFFER_DAILY;
            }
            if (!daily)
            {
                fill = 225; //Data fascie festività
                n = 0;
                // Dates are read in day, month pairs until 24 entries or a 0xff marker. Entries
                // not read keep their initial values.
                while (n < 24 && buffer[fill] != 0xff)
                {
                    p.SpecialDate[n].Day = buffer[fill++];
                    p.SpecialDate[n].Month = buffer[fill++];
                    n++;
                }
                fill = 273; //Data Inizio/Fine vacanze
                n = 0;
                // Four-byte ranges are read until five have been read or the start-day position
                // holds 0xff.
                while (n < 5 && buffer[fill] != 0xff)
                {
                    p.StartDate[n].Day = buffer[fill++];
                    p.StartDate[n].Month = buffer[fill++];
                    p.StopDate[n].Day = buffer[fill++];
                    p.StopDate[n].Month = buffer[fill++];
                    n++;
                }
            }
            return p;
        }

        /// <summary>
        /// The Constructor
        /// </summary>
        public POnOffBlock()
            : base()
        {
            // The block starts with a zeroed 16-byte configuration buffer, so Daily reads false
            // and all packed addresses and masks are 0 until set. The setpoint buffer is not
            // allocated in this constructor; CreateForLibrary gets one through the Daily setter.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 500;
            PrimitiveModule.ISC = 8;
            Help1 = "intro_ponoff.htm";
            Help2 = "configuration_ponoff.htm";
            Help3 = "setpoints_ponoff.htm";
        }
    }
}
