/*
 * Defines controller configuration classes for several CPU families, each deriving from DDCWce and
 * returning a fixed label from GetCPUDescription. Constructors set the CPU type, serial-port
 * defaults and, for one model, an internal board. The Modulo branch adds an I2C configuration
 * buffer, a flag kept in the runtime configuration bytes, and packing of each bus board's I2C
 * messages into one flat buffer. A running message counter is passed by ref through each board, so
 * every board's bytes land at the slot where its messages begin. DDCX packs through its own board
 * method, packs Modbus serial messages the same way, and builds an HMI tree of status bits and
 * call counters over fixed PLC memory areas.
 */
using System;
using System.Collections.Generic;
using System.Text;

using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
    #region Beckhoff CPU
    /// <summary>
    /// Base for the controller model below; it changes nothing but the text returned by
    /// GetCPUDescription.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DDCWceBeckhoff : DDCWce
    {
        /// <summary>
        /// Returns a fixed label; each subclass below overrides it with its own text.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "CPU Beckhoff";
        }
    }

    [FileVersion("CFG_V01")]
    public class DDCWceCX8090 : DDCWceBeckhoff
    {
        /// <summary>
        /// Sets serial ports 0 through 3 to one identical parameter set, with 9600 as the third
        /// argument, then fixes the CPU type and turns AutoSaveNVRAM off.
        /// </summary>
        public DDCWceCX8090()
        {
            SetSerial(0, 0, 9600, 0, 0, 0);
            SetSerial(1, 0, 9600, 0, 0, 0);
            SetSerial(2, 0, 9600, 0, 0, 0);
            SetSerial(3, 0, 9600, 0, 0, 0);
            this.CPUType = CPUTypes.CPU_BECKHOFF;
            this.AutoSaveNVRAM = false;
        }

        public override string GetCPUDescription()
        {
            return "CPU-CX";
        }
    }
    #endregion

    #region Modulo Smart
    /// <summary>
    /// Adds I2C bus support to DDCWce: a serializable configuration buffer, a 400 kHz flag stored
    /// in the runtime configuration, and CreateI2CBuffer, which lays out the messages of every
    /// transferring bus board.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DDCModuloWce : DDCWce
    {
        /// <summary>
        /// This caps how many messages CreateI2CBuffer packs. The buffer it returns is this count
        /// times PLC.I2C_MESSAGE_LEN bytes.
        /// </summary>
        public const int I2C_MAXMESSAGES = 62;
        // Configuration buffer
        [BinSerializable(300)]
        public byte[] I2CBuffer;
        public int ADDRESS_I2CCONFIGURATION = 0x13000;
        public int SIZE_I2CCONFIGURATION = 0x1000;

        public DDCModuloWce()
        {
            // Field initializers run before the constructor body, so SIZE_I2CCONFIGURATION is
            // already 0x1000 here and I2CBuffer gets 4096 bytes.
            I2CBuffer = new byte[SIZE_I2CCONFIGURATION];
            this.CPUType = CPUTypes.CPU_WCE;
        }

        /// <summary>
        /// Stored as bit 0 of RTConfigurationBuffer[9]; the setter ORs with 1 or ANDs with 0xFE, so
        /// the other seven bits of that byte keep their values. Example: byte 0x06 becomes 0x07
        /// when set and returns to 0x06 when cleared.
        /// </summary>
        public bool I2C400kHz
        {
            get
            {
                if ((RTConfigurationBuffer[9] & 1) == 1) return true;
                else return false;
            }
            set
            {
                if (value == true) this.RTConfigurationBuffer[9] = (byte)(this.RTConfigurationBuffer[9] | 1);
                else this.RTConfigurationBuffer[9] = (byte)(this.RTConfigurationBuffer[9] & 0xFE);
            }
        }

        /// <summary>
        /// Walks Boards in order and keeps messages as a running count across boards: each board's
        /// GetI2CBuffers receives the count by ref and advances it by the messages it produced.
        /// Only bus boards take part. On any overflow the method reports an error and returns the
        /// buffer filled so far.
        /// </summary>
        public virtual byte[] CreateI2CBuffer(out int messages, ref IOPointerWce ioaddress)
        {
            messages = 0;
            int fitstmessage = 0;
            // Number of messages * 64 (length of each message)
            byte[] buffer = new byte[I2C_MAXMESSAGES * PLC.I2C_MESSAGE_LEN];
            byte[] boardbyte = null;
            // The foreach casts every element of Boards to DDCModuloWceBoard; an element of
            // another type throws InvalidCastException.
            foreach (DDCModuloWceBoard b in Boards)
            {
                // It initiates the collection above the module 
                if (b.BusBoard)
                {
                    // Cleared before the NotTransferIO test, so a bus board that does not transfer
                    // I/O ends with an empty message list.
                    b.I2CMessages.Clear();
                    // It is master
                    if (!b.NotTransferIO)
                    {
                        // We have to limit it - otherwise it will overwrite some internal data
                        if (messages >= I2C_MAXMESSAGES)
                        {
                            // This line is important - otherwise it will overwrite the message buffers, 
                            // because it is async operation, so it will be included in build
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXMESSAGES")));
                            // Returns the buffer as built so far; boards after this one get no
                            // messages, and their I2CMessages lists are not cleared.
                            return buffer;
                        }
                        // fitstmessage records the first message index this board will own; its
                        // bytes are copied to fitstmessage * 64, so a board starting at message 3
                        // lands at byte 192.
                        fitstmessage = messages;
                        // If bus board enable all DIs and DOs !!!!!
                        if (b.BusBoard)
                        {
                            // These checks only report; packing goes on even when the DI or DO
                            // count in ioaddress is above MaxDI or MaxDO.
                            if (ioaddress.DICount > MaxDI)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDIS")));
                            }
                            if (ioaddress.DOCount > MaxDO)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDOS")));
                            }
                        }
                        int blen = messages;
                        boardbyte = b.GetI2CBuffers(ref messages, ref ioaddress);
                        // Indices from blen up to messages - 1 are the ones this board just added;
                        // a count going from 4 to 7 records 4, 5 and 6 in I2CMessages.
                        for (int i = blen; i < messages; i++)
                        {
                            b.I2CMessages.Add(i);
                        }
                        // A null result copies nothing, but the message count the board reported
                        // still stands for the boards after it.
                        if (boardbyte != null)
                        {
                            // A board whose bytes would overrun the 62-message buffer is reported
                            // and not copied.
                            if (fitstmessage * 64 + boardbyte.Length > buffer.Length)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXMESSAGES")));
                                return buffer;
                            }
                            Array.Copy(boardbyte, 0, buffer, fitstmessage * 64, boardbyte.Length);
                        }
                    }
                }
            }
            return buffer;
        }

        public override string GetCPUDescription()
        {
            return "CPU Modulo";
        }
    }

    /// <summary>
    /// Modulo CPU variant with reserved serializable fields and an I/O enable flag; the constructor
    /// also sets a default IPAddress.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DDCCincoze : DDCModuloWce
    {
        /// <summary>
        /// Reserved fields are marked for binary serialization under numbers 400 to 409; the
        /// constructor fills the buffers and the string so they are never null on a new instance.
        /// </summary>
        [BinSerializable(400)]
        public byte[] ResBuffer1;
        [BinSerializable(401)]
        public byte[] ResBuffer2;
        [BinSerializable(402)]
        public byte[] ResBuffer3;
        [BinSerializable(403)]
        public int Res1;
        [BinSerializable(404)]
        public int Res2;
        [BinSerializable(405)]
        public int Res3;
        [BinSerializable(406)]
        public bool Resb1;
        [BinSerializable(407)]
        public bool Resb2;
        [BinSerializable(408)]
        public bool Resb3;
        [BinSerializable(409)]
        public string ResString1;

        public DDCCincoze()
        {
            ResBuffer1 = new byte[1024];
            ResBuffer2 = new byte[1024];
            ResBuffer3 = new byte[1024];
            this.ResString1 = "";
            this.IPAddress = "192.168.1.111";
        }

        /// <summary>
        /// Stored as bit 2 (mask 4) of RTConfigurationBuffer[8]; clearing ANDs with 0xFB, so the
        /// other bits stay as they are. Example: byte 0x01 becomes 0x05 when enabled.
        /// </summary>
        public bool CincozeIOEnabled
        {
            get
            {
                if ((RTConfigurationBuffer[8] & 4) == 4) return true;
                else return false;
            }
            set
            {
                if (value == true) this.RTConfigurationBuffer[8] = (byte)(this.RTConfigurationBuffer[8] | 4);
                else this.RTConfigurationBuffer[8] = (byte)(this.RTConfigurationBuffer[8] & 0xFB);
            }
        }
    }

    [FileVersion("CFG_V01")]
    public class DDCCincozeDA1000 : DDCCincoze
    {
        /// <summary>
        /// More reserved serialized fields under numbers 500 to 505; only ResBuffer5 is allocated,
        /// the others keep their type defaults.
        /// </summary>
        [BinSerializable(500)]
        public byte[] ResBuffer5;
        [BinSerializable(501)]
        public bool Resb5;
        [BinSerializable(502)]
        public bool Resb6;
        [BinSerializable(503)]
        public bool Resb7;
        [BinSerializable(504)]
        public int Res5;
        [BinSerializable(505)]
        public int Res6;

        /// <summary>
        /// Sets all four serial ports with 8 as the fourth argument where the model above passes 0,
        /// fixes the CPU type, adds one internal board that is given a reference to this
        /// controller, and sets MaxBusSlots to 0.
        /// </summary>
        public DDCCincozeDA1000()
        {
            this.ResBuffer5 = new byte[1024];
            SetSerial(0, 0, 9600, 8, 0, 0);
            SetSerial(1, 0, 9600, 8, 0, 0);
            SetSerial(2, 0, 9600, 8, 0, 0);
            SetSerial(3, 0, 9600, 8, 0, 0);
            this.CPUType = CPUTypes.CPU_DA1000;
            this.AutoSaveNVRAM = false;
            DA1000_Internal da = new DA1000_Internal(this);
            AddBoard(da);
            this.MaxBusSlots = 0;
        }

        public override string GetCPUDescription()
        {
            return "CPU DA-1000";
        }
    }
    #endregion

    #region Modulo DDCX
    /// <summary>
    /// Modulo CPU variant with a serial I/O configuration buffer and status areas; it packs I2C
    /// messages through the DDCX board method and adds serial packing and HMI status nodes.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DDCX : DDCModuloWce
    {
        /// <summary>
        /// Reserved values under serialization numbers 801 to 806; nothing here sets them, so they
        /// keep 0 and false.
        /// </summary>
        [BinSerializable(801)]
        public int Reserved1;
        [BinSerializable(802)]
        public int Reserved2;
        [BinSerializable(803)]
        public int Reserved3;
        [BinSerializable(804)]
        public int Reserved4;
        [BinSerializable(805)]
        public bool ReservedBool1;
        [BinSerializable(806)]
        public bool ReservedBool2;
        [BinSerializable(810)]
        public UInt16 SerialIOTimeout;

        [BinSerializable(815)]
        public byte[] SerialIOBuffer;		

        /// <summary>
        /// Address and size constants for PLC memory areas. 220 messages of 32 bytes make 7040
        /// bytes, which fits the 0x2000 (8192) byte serial configuration area; MAX_SERIALSLOTS and
        /// MAX_SERIALMESSAGE set how many HMI status nodes are generated.
        /// </summary>
        public int ADDRESS_SERIALCONFIGURATION = 0x17000;
        public int SIZE_SERIALCONFIGURATION = 0x02000;
        public int IOSERIAL_MAXMESSAGES = 220;
        public int IOSERIAL_MESSAGE_LEN = 32;         
        public int ADDRESS_SERIALIOMESSAGESTATUS = 0x90000;
        public int SIZE_SERIALIOMESSAGESTATUS = 0x04000;
        public int ADDRESS_SERIALIOSLOTSSTATUS = 0x94000;
        public int SIZE_SERIALIOSLOTSSTATUS = 0x00800;
        public int MAX_SERIALSLOTS = 255;
        public int MAX_SERIALMESSAGE = 256;

        public DDCX() 
        {
            // Runs after the field initializers, so the buffer gets SIZE_SERIALCONFIGURATION, 8192
            // bytes.
            SerialIOBuffer = new byte[SIZE_SERIALCONFIGURATION];
        }

        protected override void InitPLCWCe()
        {
            base.InitPLCWCe();
        }

        #region I2C
        /// <summary>
        /// Same packing rules as the base method, but each element is cast to SmartBoard and the
        /// bytes come from GetDDCXI2CBuffers.
        /// </summary>
        public override byte[] CreateI2CBuffer(out int messages, ref IOPointerWce ioaddress)
        {
            messages = 0;
            int fitstmessage = 0;
            // Number of messages * 64 (length of each message)
            byte[] buffer = new byte[I2C_MAXMESSAGES * PLC.I2C_MESSAGE_LEN];
            byte[] boardbyte = null;
            foreach (SmartBoard b in Boards)
            {
                // It initiates the collection above the module 
                if (b.BusBoard)
                {
                    b.I2CMessages.Clear();
                    // It is master
                    if (!b.NotTransferIO)
                    {
                        // We have to limit it - otherwise it will overwrite some internal data
                        if (messages >= I2C_MAXMESSAGES)
                        {
                            // This line is important - otherwise it will overwrite the message buffers, 
                            // because it is async operation, so it will be included in build
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXMESSAGES")));
                            return buffer;
                        }
                        fitstmessage = messages;
                        // If bus board enable all DIs and DOs !!!!!
                        if (b.BusBoard)
                        {
                            if (ioaddress.DICount > MaxDI)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDIS")));
                            }
                            if (ioaddress.DOCount > MaxDO)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDOS")));
                            }
                        }
                        int blen = messages;
                        boardbyte = b.GetDDCXI2CBuffers(ref messages, ref ioaddress);
                        for (int i = blen; i < messages; i++)
                        {
                            b.I2CMessages.Add(i);
                        }
                        if (boardbyte != null)
                        {
                            if (fitstmessage * 64 + boardbyte.Length > buffer.Length)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXMESSAGES")));
                                return buffer;
                            }
                            Array.Copy(boardbyte, 0, buffer, fitstmessage * 64, boardbyte.Length);
                        }
                    }
                }
            }
            return buffer;
        }
        #endregion

        #region Serial 
        /// <summary>
        /// Only ModbusDeviceCompact boards contribute. Each one's messages are placed at the
        /// message index where it starts, times 32 bytes. A board whose messages would pass
        /// IOSERIAL_MAXMESSAGES is reported and not copied.
        /// </summary>
        public byte[] CreateSerialBuffer(out int messages, ref IOPointerWce ioaddress)
        {
            // 7040 bytes: one 32-byte slot for each of the 220 messages.
            byte[] buffer = new byte[IOSERIAL_MAXMESSAGES * IOSERIAL_MESSAGE_LEN];
            byte[] boardbyte = null;
            int fitstmessage = 0;
            messages = 0;
            // Boards is wrapped in a one-element list, so the outer loop runs once, over the whole
            // board collection.
            List<Boards> boards = new List<Boards>();
            boards.Add(Boards);
            foreach (Boards bo in boards)
            {
                foreach (SmartBoard b in bo)
                {
                    if (b is ModbusDeviceCompact)
                    {
                        // Unlike the I2C packing, no message-count check happens before asking the
                        // board; only the copy below is guarded.
                        fitstmessage = messages;
                        boardbyte = b.GetDDCXSerialBuffers(((ModbusDeviceCompact)b).ComPort, ref messages, ref ioaddress);
                        if (boardbyte != null)
                        {
                            // Example: a board starting at message 218 that returns 128 bytes
                            // needs 6976 + 128 = 7104 bytes, more than 7040, so it is reported and
                            // the partly filled buffer is returned.
                            if (fitstmessage * IOSERIAL_MESSAGE_LEN + boardbyte.Length > buffer.Length)
                            {
                                App.AddError(new Error("Serial messages exceed the maximum of " + IOSERIAL_MAXMESSAGES.ToString()));
                                return buffer;
                            }
                            // A board starting at message 5 is copied to byte offset 160.
                            Array.Copy(boardbyte, 0, buffer, fitstmessage * IOSERIAL_MESSAGE_LEN, boardbyte.Length);
                        }
                    }
                }
            }
            return buffer;
        }
        #endregion

        public override string GetCPUDescription()
        {
            return "CPU DDCX";
        }

        #region Comunication HMI

        /// <summary>
        /// Builds the tree Comunication &gt; Serials, with Slots and Msg under Serials and Calls
        /// under Slots. It adds one status bit in Slots and two DINT counters in Calls for each of
        /// MAX_SERIALSLOTS slots, and one status bit in Msg for each of MAX_SERIALMESSAGE messages.
        /// Every node carries this controller's Code and reads PLC memory at fixed offsets from the
        /// status area constants.
        /// </summary>
        internal void GenerateComunicationHMI(HMINodeGroup hmigroup)
        {

            HMINodeGroup subgroup = new HMINodeGroup("Comunication");
            HMINodeGroup subgroup1 = new HMINodeGroup("Serials");
            HMINodeGroup subgroup2 = new HMINodeGroup("Slots");
            HMINodeGroup subgroup3 = new HMINodeGroup("Msg");
            HMINodeGroup subgroup4 = new HMINodeGroup("Calls");

            hmigroup.AddNode(subgroup);
            subgroup.AddNode(subgroup1);
            subgroup1.AddNode(subgroup2);
            subgroup1.AddNode(subgroup3);
            subgroup2.AddNode(subgroup4);

            //Status of the serial
            int i = ADDRESS_SERIALIOSLOTSSTATUS + 4;

            // Slot status bits are packed eight to a byte starting 4 bytes into the slot status
            // area; slot 9 is bit 0 of the second byte, and 255 slots use 32 bytes.
            int address2 = ADDRESS_SERIALIOSLOTSSTATUS + 4;
            int bit = 0;
            // i steps 16 bytes per slot: 4 before each counter and 8 more at the loop end. Slot
            // 1's Calls and BadCalls sit at ADDRESS_SERIALIOSLOTSSTATUS + 8 and + 12, slot 2's at
            // + 24 and + 28.
            for (int j = 0; j < MAX_SERIALSLOTS; j++)
            {
                HMIDigitalNode HMIDigitalNodeSTATE = new HMIDigitalNode();
                HMIDigitalNodeSTATE.Code = this.Code;
                HMIDigitalNodeSTATE.Address = address2;
                HMIDigitalNodeSTATE.Bit = bit;
                HMIDigitalNodeSTATE.OneText = "Good";
                HMIDigitalNodeSTATE.ZeroText = "Bad";
                HMIDigitalNodeSTATE.AccessRights = HMI.AccessRights.READABLE;
                HMIDigitalNodeSTATE.SamplingTime = 5000;
                HMIDigitalNodeSTATE.Type = RalroVio.Controls.Pin.Types.PLC_BYTE;
                HMIDigitalNodeSTATE.Len = 1;
                HMIDigitalNodeSTATE.Category = HMI.Categories.DIGITAL;
                HMIDigitalNodeSTATE.CanonicalType = RalroVio.Controls.Pin.Types.DIGITAL;
                HMIDigitalNodeSTATE.Name = "S"+(j+1).ToString()+"_Good";
                HMIDigitalNodeSTATE.Remark = "";
                HMIDigitalNodeSTATE.Export = true;
                HMIDigitalNodeSTATE.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.DI, HMIDigitalNodeSTATE.Remark);
                subgroup2.AddNode(HMIDigitalNodeSTATE);

                // After bit 7 the next slot moves to bit 0 of the following byte.
                bit++;
                if (bit >= 8)
                {
                    bit = 0;
                    address2++;
                }

                i += 4;
                HMIAnalogNode HMIAnalogNodeCall = new HMIAnalogNode();
                HMIAnalogNodeCall.Code = this.Code;
                HMIAnalogNodeCall.Address = i;
                HMIAnalogNodeCall.Type = RalroVio.Controls.Pin.Types.DINT;
                HMIAnalogNodeCall.CanonicalType = RalroVio.Controls.Pin.Types.DINT;
                HMIAnalogNodeCall.MinValue = 0;
                HMIAnalogNodeCall.MaxValue = RalroVio.Controls.Pin.MaxValues[(int)RalroVio.Controls.Pin.Types.DINT];
                HMIAnalogNodeCall.Formula = "";
                HMIAnalogNodeCall.InvFormula = "";
                HMIAnalogNodeCall.Digits = 0;
                HMIAnalogNodeCall.Len = 4;
                HMIAnalogNodeCall.Deadband = 0;
                HMIAnalogNodeCall.AccessRights = HMI.AccessRights.READ_WRITE;
                HMIAnalogNodeCall.SamplingTime = 5000;
                HMIAnalogNodeCall.Name = "S" + (j + 1).ToString() + "_Calls";
                HMIAnalogNodeCall.Remark = "";
                subgroup4.AddNode(HMIAnalogNodeCall);

                i += 4;
                HMIAnalogNodeCall = new HMIAnalogNode();
                HMIAnalogNodeCall.Code = this.Code;
                HMIAnalogNodeCall.Address = i;
                HMIAnalogNodeCall.Type = RalroVio.Controls.Pin.Types.DINT;
                HMIAnalogNodeCall.CanonicalType = RalroVio.Controls.Pin.Types.DINT;
                HMIAnalogNodeCall.MinValue = 0;
                HMIAnalogNodeCall.MaxValue = RalroVio.Controls.Pin.MaxValues[(int)RalroVio.Controls.Pin.Types.DINT];
                HMIAnalogNodeCall.Formula = "";
                HMIAnalogNodeCall.InvFormula = "";
                HMIAnalogNodeCall.Digits = 0;
                HMIAnalogNodeCall.Len = 4;
                HMIAnalogNodeCall.Deadband = 0;
                HMIAnalogNodeCall.AccessRights = HMI.AccessRights.READ_WRITE;
                HMIAnalogNodeCall.SamplingTime = 5000;
                HMIAnalogNodeCall.Name = "S" + (j + 1).ToString() + "_BadCalls";
                HMIAnalogNodeCall.Remark = "";
                subgroup4.AddNode(HMIAnalogNodeCall);

                // Together with the next increment this skips 8 bytes, reaching the start of the
                // next slot's 16-byte block.
                i += 4;

                i += 4;

            }//for (int j = 0; j < MAX_SERIALSLOTS; j++)

            //Status of the messages
            address2 = ADDRESS_SERIALIOMESSAGESTATUS + 4;
            // Message status bits start 4 bytes into the message status area, eight per byte;
            // message 10 is bit 1 of the byte at ADDRESS_SERIALIOMESSAGESTATUS + 5, and the 256
            // messages fill exactly 32 bytes.
            bit = 0;
            for (int j = 0; j < MAX_SERIALMESSAGE; j++)
            {
                HMIDigitalNode HMIDigitalNodeEnable = new HMIDigitalNode();
                HMIDigitalNodeEnable.Code = this.Code;
                HMIDigitalNodeEnable.Address = address2;
                HMIDigitalNodeEnable.Bit = bit;
                HMIDigitalNodeEnable.OneText = "Good";
                HMIDigitalNodeEnable.ZeroText = "Bad";
                HMIDigitalNodeEnable.AccessRights = HMI.AccessRights.READABLE;
                HMIDigitalNodeEnable.SamplingTime = 5000;
                HMIDigitalNodeEnable.Type = RalroVio.Controls.Pin.Types.PLC_BYTE;
                HMIDigitalNodeEnable.Len = 1;
                HMIDigitalNodeEnable.Category = HMI.Categories.DIGITAL;
                HMIDigitalNodeEnable.CanonicalType = RalroVio.Controls.Pin.Types.DIGITAL;
                HMIDigitalNodeEnable.Name = "Msg" + (j + 1).ToString() + "_Good";
                HMIDigitalNodeEnable.Remark = "";
                HMIDigitalNodeEnable.Export = true;
                HMIDigitalNodeEnable.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.DI, HMIDigitalNodeEnable.Remark);
                subgroup3.AddNode(HMIDigitalNodeEnable);

                bit++;
                if (bit >= 8)
                {
                    bit = 0;
                    address2++;
                }

            }//for (int j = 0; j < MAX_SERIALMESSAGE; j++)

        }

        #endregion
    }
    #endregion
}
