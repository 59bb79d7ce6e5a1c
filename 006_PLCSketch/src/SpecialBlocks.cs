/*
 * Defines special diagram blocks whose address handling differs from ordinary blocks. The on/off
 * timer variants seed a default schedule, and the cast block copies, splits or bit-splits its X
 * address onto its other pins and onto the pins wired to them. The message blocks pack their
 * settings and pin addresses into byte records appended to I2C or RS485 buffers. Fixed and
 * property address blocks bind a single pin to a preset or computed absolute address. Addresses
 * are assigned through each block's FillAbsoluteAddress(plc, ref modules), which reports conflicts
 * or missing parents through App.AddError with a locator for the offending pin. The message buffer
 * builders read the AbsoluteAddress values the pins hold when they run, so the fill pass must run
 * before them.
 */
using System;
using System.Collections;
using System.Text;
using System.Drawing;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor.Collections;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Daily on/off timer: the constructor builds a one-day program in which each of the seven rows
    /// starts 08:00 and stops 18:30, then encodes it with Daily set to true.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class POnOffDailyBlock : POnOffBlock
    {
        public POnOffDailyBlock()
        {
            Daily = true;
            // Only interval 0 of each row is set; the other intervals keep whatever OnOffProgram
            // initialises them to.
            POnOffBlock.OnOffProgram p = new POnOffBlock.OnOffProgram();
            p.Days = 1;
            for (int i = 0; i < 7; i++)
            {
                p.StartTime[i, 0].Hours = 8;
                p.StartTime[i, 0].Minutes = 0;
                p.StopTime[i, 0].Hours = 18;
                p.StopTime[i, 0].Minutes = 30;
            }
            // The setpoint buffer is passed by ref, so Parse can replace the array itself and not
            // only its contents.
            POnOffBlock.Parse(ref this.PrimitiveModule.DefaultSetpointBuffer, p, Daily);
        }

        /// <summary>
        /// Hides the base factory; the cast requires the base factory, given true, to return a
        /// POnOffDailyBlock, or an InvalidCastException is thrown.
        /// </summary>
        public static new POnOffDailyBlock CreateForLibrary()
        {
            return (POnOffDailyBlock)POnOffBlock.CreateForLibrary(true);
        }
    }

    /// <summary>
    /// Weekly/yearly counterpart of the daily block: same 08:00 to 18:30 intervals, but Days is 7
    /// and Daily is false, so Parse encodes the non-daily layout.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class POnOffYearBlock : POnOffBlock
    {
        public POnOffYearBlock()
        {
            Daily = false;
            POnOffBlock.OnOffProgram p = new POnOffBlock.OnOffProgram();
            p.Days = 7;
            for (int i = 0; i < 7; i++)
            {
                p.StartTime[i, 0].Hours = 8;
                p.StartTime[i, 0].Minutes = 0;
                p.StopTime[i, 0].Hours = 18;
                p.StopTime[i, 0].Minutes = 30;
            }
            POnOffBlock.Parse(ref this.PrimitiveModule.DefaultSetpointBuffer, p, Daily);
        }

        /// <summary>
        /// As in the daily block, the cast requires the base factory, given false, to return a
        /// POnOffYearBlock.
        /// </summary>
        public static new POnOffYearBlock CreateForLibrary()
        {
            return (POnOffYearBlock)POnOffBlock.CreateForLibrary(false);
        }
    }

    /// <summary>
    /// Pin 0 is the source X and pin 1 is Y; SPLIT and SPLITBITS also use every pin past index 1 as
    /// an extra output.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CastBlock : SketchBlock
    {
        /// <summary>
        /// COPY gives Y the same address as X, SPLIT gives pin i the address of X moved on by i-1
        /// words, and SPLITBITS gives pin i the same address as X with bit i-1.
        /// </summary>
        public enum CastFunctions
        {
            COPY,
            SPLIT,
            SPLITBITS,
        }

        CastFunctions m_castFunction;
        /// <summary>
        /// Serialization tag 300 stores the selected function with the block.
        /// </summary>
        [BinSerializable(300)]
        public CastFunctions CastFunction
        {
            get { return m_castFunction; }
            set { m_castFunction = value; }
        }

        /// <summary>
        /// Assumes at least one pin exists; XPin and YPin index the pin list directly and throw if
        /// it is shorter.
        /// </summary>
        public Pin XPin
        {
            get { return (Pin)Pins[0]; }
        }

        public Pin YPin
        {
            get { return (Pin)Pins[1]; }
        }

        public CastBlock()
            : base()
        {
            StartColor = Color.LightGray;
            EndColor = Color.White;
            CastFunction = CastFunctions.COPY;
            BlockShape = BlockShapes.RECTANGLE3T;
        }

        public CastBlock(CastFunctions castfunction)
            : base()
        {
            StartColor = Color.LightGray;
            EndColor = Color.White;
            CastFunction = castfunction;
            BlockShape = BlockShapes.RECTANGLE3T;
        }

        /// <summary>
        /// Propagates X's address forward: it sets this block's outputs, then every pin wired to
        /// them. When such a pin sits on another CastBlock, that block's matching output is cleared
        /// and its own fill runs again, so a chain of cast blocks inherits the address down the
        /// line. The p.Parent != this check keeps a block from restarting itself.
        /// </summary>
        public override void FillAbsoluteAddress(PLC plc, ref ArrayList modules)
        {
            switch (m_castFunction)
            {
                case CastFunctions.COPY:
                    // Y is accepted when it is still empty or already equals X; any other address
                    // on Y is a conflict, reported below without touching the connected pins.
                    if (YPin.Address == "" || YPin.Address == XPin.Address)
                    {
                        YPin.Address = XPin.Address;
                        YPin.AbsoluteAddress = XPin.AbsoluteAddress;
                        YPin.Allocated = true;
                        
                        // Every connected pin that is unallocated, or allocated with an empty
                        // address as Reserve leaves it, is filled; the loop stops at the first
                        // conflicting one.
                        foreach (Pin p in YPin)
                        {
                            // && binds tighter than ||, so this reads: not allocated, or allocated
                            // with an empty address and not fixed. A pin with FixAllocation set is
                            // never overwritten here and falls through to the conflict test
                            // instead.
                            if (!p.Allocated || p.Allocated && p.Address == "" && !p.FixAllocation)
                            {
                                p.Address = XPin.Address;
                                p.AbsoluteAddress = XPin.AbsoluteAddress;
                                p.Allocated = true;
                                // Clearing the other block's Y first makes its own test at the top
                                // of this method accept the new address instead of reporting a
                                // conflict.
                                if (p.Parent is CastBlock && p.Parent != this)
                                {
                                    ((CastBlock)p.Parent).YPin.Address = "";
                                    ((CastBlock)p.Parent).FillAbsoluteAddress(plc, ref modules);
                                }
                            }
                            else
                            if (p.Allocated && XPin.Address != p.Address)
                            {
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, p.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                            new FBDMessageFinder(p.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                                break;
                            }
                        }
                    }
                    else
                    {
                        // Reached when Y already holds an address that differs from X; nothing is
                        // propagated in this case.
                        App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, YPin.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                    new FBDMessageFinder(YPin.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    }
                    break;
                case CastFunctions.SPLIT:
                    // Starts at index 1, so Y is output 0 of the split. Example: X = "VI.10" at
                    // absolute 100 gives pin 1 "VI.10"/100, pin 2 "VI.11"/101 and pin 3
                    // "VI.12"/102.
                    for (int i = 1; i < Pins.Count; i++)
                    {
                        // The same rule as COPY, applied per pin: only an empty address or one
                        // equal to X may be replaced.
                        if (((Pin)Pins[i]).Address == "" || ((Pin)Pins[i]).Address == XPin.Address)
                        {
                            ((Pin)Pins[i]).Address = IncAddress(XPin.Address, i - 1);
                            ((Pin)Pins[i]).AbsoluteAddress = XPin.AbsoluteAddress + i - 1;
                            ((Pin)Pins[i]).Allocated = true;
                        }
                        else
                        {
                            App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, YPin.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                        new FBDMessageFinder(YPin.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                        }
                        // Unlike COPY, this loop has no break, so each conflicting connected pin
                        // gets its own error.
                        foreach (Pin p in ((Pin)Pins[i]))
                        {
                            if (!p.Allocated || p.Allocated && p.Address == "" && !p.FixAllocation)
                            {
                                p.Address = IncAddress(XPin.Address, i - 1);
                                p.AbsoluteAddress = XPin.AbsoluteAddress + i - 1;
                                p.Allocated = true;
                                // The other block's pin is indexed with this block's i, so that
                                // block must have at least i+1 pins or the indexer throws.
                                if (p.Parent is CastBlock && p.Parent != this)
                                {
                                    ((Pin)((CastBlock)p.Parent).Pins[i]).Address = "";
                                    ((CastBlock)p.Parent).FillAbsoluteAddress(plc, ref modules);
                                }
                            }
                            else
                            if (p.Allocated && ((Pin)Pins[i]).Address != p.Address)
                            {
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, p.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                            new FBDMessageFinder(p.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                            }
                        }
                    }
                    break;
                case CastFunctions.SPLITBITS:
                    // Every output shares X's word and absolute address and differs only in Bit.
                    // Example: pin 1 gets bit 0, pin 4 gets bit 3.
                    for (int i = 1; i < Pins.Count; i++)
                    {
                        if (((Pin)Pins[i]).Address == "" || ((Pin)Pins[i]).Address == XPin.Address)
                        {
                            ((Pin)Pins[i]).Address = XPin.Address;
                            ((Pin)Pins[i]).Bit = (byte)(i-1);
                            ((Pin)Pins[i]).AbsoluteAddress = XPin.AbsoluteAddress;
                            ((Pin)Pins[i]).Allocated = true;
                        }
                        else
                        {
                            App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, YPin.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                        new FBDMessageFinder(YPin.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name))); 
                        }
                        // Connected pins get the same word and the bit of the output they are
                        // wired to, with the same conflict and recursion rules as SPLIT.
                        foreach (Pin p in ((Pin)Pins[i]))
                        {
                            if (!p.Allocated || p.Allocated && p.Address == "" && !p.FixAllocation)
                            {
                                p.Address = XPin.Address;
                                p.AbsoluteAddress = XPin.AbsoluteAddress;
                                p.Bit = (byte)(i - 1);
                                p.Allocated = true;
                                if (p.Parent is CastBlock && p.Parent != this)
                                {
                                    ((Pin)((CastBlock)p.Parent).Pins[i]).Address = "";
                                    ((CastBlock)p.Parent).FillAbsoluteAddress(plc, ref modules);
                                }
                            }
                            else
                            if (p.Allocated && ((Pin)Pins[i]).Address != p.Address)
                            {
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_CONSTANTCONFLICT"), XPin.Address, p.Address), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                            new FBDMessageFinder(p.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                            }
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Marks pins 1 and up as allocated with an empty address and leaves FixAllocation as it
        /// is. That is the one allocated state both checks in FillAbsoluteAddress still overwrite,
        /// on this block's outputs and on wired pins alike.
        /// </summary>
        public void Reserve()
        {
            for (int i = 1; i < Pins.Count; i++)
            {
                ((Pin)Pins[i]).Allocated = true;
                ((Pin)Pins[i]).Address = "";
            }
        }

        /// <summary>
        /// Splits at the first dot, parses the rest as a decimal number, adds inc and rejoins.
        /// Example: "M.7" with inc 3 gives "M.10", and "M.007" with inc 1 gives "M.8", because
        /// leading zeros are lost. With no dot the whole string is parsed and the prefix is empty.
        /// A suffix that is not decimal digits throws FormatException.
        /// </summary>
        string IncAddress(string oldaddress, int inc)
        {
            int ixDot = oldaddress.IndexOf('.');
            int ad = Convert.ToInt32(oldaddress.Substring(ixDot + 1, oldaddress.Length - ixDot - 1));
            ad += inc;
            return oldaddress.Substring(0, ixDot + 1) + Convert.ToString(ad);
        }
    }

    /// <summary>
    /// Holds the settings of a point-to-point message, serialized under tags 300 to 314, and turns
    /// them into fixed-size byte records through AddI2CBuffer and AddRS485Buffer.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MessageBlock : SketchBlock
    {
        /// <summary>
        /// In RS485 records, eZ80 writes function byte 0x65 for output and 0x67 for input;
        /// MODBUS_RTU leaves that byte at zero.
        /// </summary>
        public enum Protocols
        {
            eZ80,
            MODBUS_RTU
        }
        /// <summary>
        /// For I2C it becomes the 7-bit address shifted left with the read/write bit; for RS485 it
        /// is written as is. A value of 0 marks input messages as ack-only (bit 2).
        /// </summary>
        [BinSerializable(300)]
        public int SlaveCode;
        [BinSerializable(301)]
        public int SrcAddress;
        [BinSerializable(302)]
        public int DestAddress;
        [BinSerializable(303)]
        public bool DefaultFF;
        [BinSerializable(304)]
        public bool DefaultValue;
        /// <summary>
        /// Only the I2C records use this: 0, 1 and 2 map to bits 5 and 6, and any other value maps
        /// to 3.
        /// </summary>
        [BinSerializable(310)]
        public int UpdateMode;
        [BinSerializable(311)]
        public bool ResetTrigger;
        [BinSerializable(312)]
        public bool I2CMode;
        [BinSerializable(313)]
        public string ReservedString1;
        [BinSerializable(314)]
        public Protocols Protocol;


        /// <summary>
        /// Construction defaults; CreateForLibrary then sets pins, shape, name and the remaining
        /// options.
        /// </summary>
        public MessageBlock()
            : base()
        {
            ReservedString1 = "";
            DefaultValue = true;
            DefaultFF = false;
            SlaveCode = 1;
            SrcAddress = 0x1000;
            DestAddress = 0x2000;
            Protocol = Protocols.eZ80;
            StartColor = Color.LightGreen;
            EndColor = Color.White;
            BlockShape = BlockShapes.ELLIPSE;
        }

        /// <summary>
        /// Appends 11-byte records, Y (output) first and then X (input), each only if its pin is
        /// visible, and increments I2Cmessages once per record written. The buffer grows by copying
        /// into a new array, so callers must use the returned reference. Example: 22 existing bytes
        /// and both pins visible give a 44-byte buffer, with Y at offset 22 and X at 33.
        /// </summary>
        public void AddI2CBuffer(ref byte[] tmpMessageBlockI2Cbuffer, ref int I2Cmessages)
        {
            int ixBuffer = 0;
            int size = 11;//one message rx, and one message tx
            if (!GetPin("X").Hide && !GetPin("Y").Hide)
                size += 11;

            if (tmpMessageBlockI2Cbuffer == null)
                tmpMessageBlockI2Cbuffer = new byte[size];
            else
            {
                byte[] tmp = new byte[tmpMessageBlockI2Cbuffer.Length + size];
                Array.Copy(tmpMessageBlockI2Cbuffer, 0, tmp, 0, tmpMessageBlockI2Cbuffer.Length);
                ixBuffer = tmpMessageBlockI2Cbuffer.Length;
                tmpMessageBlockI2Cbuffer = tmp;
            }

            //output messages
            if (!GetPin("Y").Hide)
            {
                byte[] address = new byte[4];
                // Flag byte layout: bit 0 is direction (0 output, 1 input), bit 2 ack-only, bit 3
                // default output, bit 4 default destination, bits 5 and 6 update mode, bit 7 keep
                // the trigger set.
                tmpMessageBlockI2Cbuffer[ixBuffer] = 0;
                if (UpdateMode == 0)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 0x0;//always
                else if (UpdateMode == 1)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 5;//as y
                else if (UpdateMode == 2)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 2 << 5;//on off
                else
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 3 << 5;//on false/off true

                if (DefaultValue)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 3;//default output 1

                if (DefaultFF)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 4;//default destination for unrecognized messages

                //Slave 1 - Slave Y
                //-----------------
                //SLSA
                int _W = 0;
                // _W is 0, so only the shifted code and the read bit remain. Example: SlaveCode 5
                // gives 0x0B here and 0x0A in the input record. Codes above 127 lose their top bit
                // in the byte cast.
                tmpMessageBlockI2Cbuffer[ixBuffer + 1] = (byte)((_W | (SlaveCode << 1)) | 0x01);
                //Msg length
                tmpMessageBlockI2Cbuffer[ixBuffer + 2] = (byte)Math.Max(1, GetPin("Y").Parent.GetStructureLen(GetPin("Y").StructureName));
                //Source
                address = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
                // Only the low three bytes of the four-byte address are kept, in BitConverter
                // order (little-endian on common platforms). Example: 0x012345 is stored as 45 23
                // 01.
                tmpMessageBlockI2Cbuffer[ixBuffer + 3] = address[0];
                tmpMessageBlockI2Cbuffer[ixBuffer + 4] = address[1];
                tmpMessageBlockI2Cbuffer[ixBuffer + 5] = address[2];
                //trigger
                if (!GetPin("TRY").Hide)
                {
                    // Bytes 6 to 8 hold the trigger address and byte 10 a one-bit mask. Example:
                    // trigger Bit 3 gives 0x08. A hidden trigger leaves these bytes zero.
                    address = BitConverter.GetBytes(GetPin("TRY").AbsoluteAddress);
                    tmpMessageBlockI2Cbuffer[ixBuffer + 6] = address[0];
                    tmpMessageBlockI2Cbuffer[ixBuffer + 7] = address[1];
                    tmpMessageBlockI2Cbuffer[ixBuffer + 8] = address[2];
                    //trigger bit
                    tmpMessageBlockI2Cbuffer[ixBuffer + 10] = (byte)(1 << GetPin("TRY").Bit);
                    // Bit 7 is set when ResetTrigger is false, so by default the firmware is told
                    // not to clear the trigger after sending.
                    if (!ResetTrigger)
                        tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 7;//don't reset after   
                }                
                // Moves past the output record so the input record, if any, follows it directly.
                ixBuffer += 11;
                I2Cmessages++;
            }

            //input messages
            if (!GetPin("X").Hide)
            {
                byte[] address = new byte[4];
                // Direction bit 0 set to 1 marks an input message.
                tmpMessageBlockI2Cbuffer[ixBuffer] = 1;
                if (UpdateMode == 0)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 0x0;//always
                else if (UpdateMode == 1)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 5;//as y
                else if (UpdateMode == 2)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 2 << 5;//on off
                else
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 3 << 5;//on false/off true

                if (SlaveCode == 0)
                    tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 2;//ack only message
                //Slave 1 - Slave Y
                //-----------------
                //SLSA
                int _W = 0;
                tmpMessageBlockI2Cbuffer[ixBuffer + 1] = (byte)((_W | (SlaveCode << 1)) | 0x00);
                //Msg length
                tmpMessageBlockI2Cbuffer[ixBuffer + 2] = (byte)Math.Max(1, GetPin("X").Parent.GetStructureLen(GetPin("X").StructureName));
                //Source
                address = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
                // Just after this, byte 9 gets only bits 8 to 15 of DestAddress. Example: the
                // default 0x2000 gives 0x20.
                tmpMessageBlockI2Cbuffer[ixBuffer + 3] = address[0];
                tmpMessageBlockI2Cbuffer[ixBuffer + 4] = address[1];
                tmpMessageBlockI2Cbuffer[ixBuffer + 5] = address[2];
                //destination
                tmpMessageBlockI2Cbuffer[ixBuffer + 9] = (byte)(DestAddress >> 8);

                //trigger
                if (!GetPin("TRX").Hide)
                {
                    address = BitConverter.GetBytes(GetPin("TRX").AbsoluteAddress);
                    tmpMessageBlockI2Cbuffer[ixBuffer + 6] = address[0];
                    tmpMessageBlockI2Cbuffer[ixBuffer + 7] = address[1];
                    tmpMessageBlockI2Cbuffer[ixBuffer + 8] = address[2];
                    //trigger bit
                    tmpMessageBlockI2Cbuffer[ixBuffer + 10] = (byte)(1 << GetPin("TRX").Bit);
                    if (!ResetTrigger)
                        tmpMessageBlockI2Cbuffer[ixBuffer] |= 1 << 7;//don't reset after   
                }               
                ixBuffer += 11;
                I2Cmessages++;
            }
        }

        /// <summary>
        /// RS485 counterpart of AddI2CBuffer with 14-byte records and the same growth, order and
        /// counting. Layout: byte 0 flags, 1 slave code, 2 function, 3 to 5 remote address, 6
        /// length, 7 to 9 local pin address, 10 to 12 trigger address, 13 trigger bit mask. Update
        /// mode and the keep-trigger bit are not encoded.
        /// </summary>
        public void AddRS485Buffer(ref byte[] tmpMessageBlock485buffer, ref int RS485messages)
        {
            int ixBuffer = 0;
            int size = 14;//one message rx, and one message tx
            if (!GetPin("X").Hide && !GetPin("Y").Hide) 
                size += 14;

            if (tmpMessageBlock485buffer == null)
                tmpMessageBlock485buffer = new byte[size];
            else
            {
                byte[] tmp = new byte[tmpMessageBlock485buffer.Length + size];
                Array.Copy(tmpMessageBlock485buffer, 0, tmp, 0, tmpMessageBlock485buffer.Length);
                ixBuffer = tmpMessageBlock485buffer.Length;
                tmpMessageBlock485buffer = tmp;
            }

            //output messages
            if (!GetPin("Y").Hide)
            {
                byte[] address = new byte[4];
                tmpMessageBlock485buffer[ixBuffer] = 0;
                if (DefaultValue)
                    tmpMessageBlock485buffer[ixBuffer] |= 1 << 3;//default output 1

                if (DefaultFF)
                    tmpMessageBlock485buffer[ixBuffer] |= 1 << 4;//default destination for unrecognized messages

                tmpMessageBlock485buffer[ixBuffer + 1] = (byte)(SlaveCode);
                if (Protocol == Protocols.eZ80)
                    tmpMessageBlock485buffer[ixBuffer + 2] = 0x65;
                
                // The output record carries SrcAddress as the remote address, low three bytes
                // only.
                address = BitConverter.GetBytes(SrcAddress);
                tmpMessageBlock485buffer[ixBuffer + 3] = address[0];
                tmpMessageBlock485buffer[ixBuffer + 4] = address[1];
                tmpMessageBlock485buffer[ixBuffer + 5] = address[2];
                //Msg length
                tmpMessageBlock485buffer[ixBuffer + 6] = (byte)Math.Max(1, GetPin("Y").Parent.GetStructureLen(GetPin("Y").StructureName));
                //Source
                address = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
                tmpMessageBlock485buffer[ixBuffer + 7] = address[0];
                tmpMessageBlock485buffer[ixBuffer + 8] = address[1];
                tmpMessageBlock485buffer[ixBuffer + 9] = address[2];
                //trigger
                if (!GetPin("TRY").Hide)
                {
                    address = BitConverter.GetBytes(GetPin("TRY").AbsoluteAddress);
                    tmpMessageBlock485buffer[ixBuffer + 10] = address[0];
                    tmpMessageBlock485buffer[ixBuffer + 11] = address[1];
                    tmpMessageBlock485buffer[ixBuffer + 12] = address[2];
                    //trigger bit
                    tmpMessageBlock485buffer[ixBuffer + 13] = (byte)(1 << GetPin("TRY").Bit);
                }                
                ixBuffer += 14;
                RS485messages++;
            }

            //input messages
            if (!GetPin("X").Hide)
            {
                byte[] address = new byte[4];
                // Input records are tagged 2 here, not 1 as in the I2C record.
                tmpMessageBlock485buffer[ixBuffer] = 2;
                if (SlaveCode == 0)
                    tmpMessageBlock485buffer[ixBuffer] |= 1 << 2;//ack only message

                tmpMessageBlock485buffer[ixBuffer + 1] = (byte)SlaveCode;
                if (Protocol == Protocols.eZ80)
                    tmpMessageBlock485buffer[ixBuffer + 2] = 0x67;

                // The input record carries DestAddress as the remote address. Example: 0x2000
                // gives 00 20 00.
                address = BitConverter.GetBytes(DestAddress);
                tmpMessageBlock485buffer[ixBuffer + 3] = address[0];
                tmpMessageBlock485buffer[ixBuffer + 4] = address[1];
                tmpMessageBlock485buffer[ixBuffer + 5] = address[2];
                //msg length
                tmpMessageBlock485buffer[ixBuffer + 6] = (byte)Math.Max(1, GetPin("X").Parent.GetStructureLen(GetPin("X").StructureName));

                address = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
                tmpMessageBlock485buffer[ixBuffer + 7] = address[0];
                tmpMessageBlock485buffer[ixBuffer + 8] = address[1];
                tmpMessageBlock485buffer[ixBuffer + 9] = address[2];
                
                //trigger
                if (!GetPin("TRX").Hide)
                {
                    address = BitConverter.GetBytes(GetPin("TRX").AbsoluteAddress);
                    tmpMessageBlock485buffer[ixBuffer + 10] = address[0];
                    tmpMessageBlock485buffer[ixBuffer + 11] = address[1];
                    tmpMessageBlock485buffer[ixBuffer + 12] = address[2];
                    //trigger bit
                    tmpMessageBlock485buffer[ixBuffer + 13] = (byte)(1 << GetPin("TRX").Bit);
                }                
                ixBuffer += 14;
                RS485messages++;
            }
        }

        /// <summary>
        /// The pins are created in the order X, TRX, TRY, Y. The trigger pins start hidden, so the
        /// trigger bytes of new message records stay zero until a trigger pin is shown.
        /// </summary>
        public new static MessageBlock CreateForLibrary()
        {
            MessageBlock r = new MessageBlock();
            r.Pins = new ArrayList();
            r.Pins.Clear();
            r.Pins.Add(new Pin("X", Pin.Types.FLAG, false, 1, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("TRX", Pin.Types.BOOL, false, 3, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("TRY", Pin.Types.BOOL, false, 4, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("Y", Pin.Types.FLAG, true, 1, 2, Pin.PinType.VERTICAL));
            r.GetPin("TRX").Hide = true;
            r.GetPin("TRY").Hide = true;
            r.GetPin("X").HaveToConnect = true;
            r.GetPin("Y").HaveToConnect = true;

            r.BlockShape = BlockShapes.ROUND4;
            r.Name = "Msg?";
            r.ImageResource = "IMG_MESSAGE";
            // The remote-board variant uses the same Identifier value.
            r.Identifier = 125;
            r.I2CMode = false;
            r.Protocol = Protocols.eZ80;
            r.ResetTrigger = false;
            r.UpdateMode = 0;
            return r;
        }

        /// <summary>
        /// Empty, so the fill pass leaves this block's pins as they are; the buffer builders use
        /// whatever absolute addresses those pins already hold.
        /// </summary>
        public override void FillAbsoluteAddress(PLC plc, ref ArrayList modules)
        {
        }
    }

    /// <summary>
    /// A message block laid out as in the base factory but with Y on row 6. Options not set here
    /// keep the constructor defaults: eZ80, UpdateMode 0, ResetTrigger false.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MessageRemoteBoardBlock : MessageBlock
    {
        public new static MessageRemoteBoardBlock CreateForLibrary()
        {
            MessageRemoteBoardBlock r = new MessageRemoteBoardBlock();
            r.Pins = new ArrayList();
            r.Pins.Clear();
            r.Pins.Add(new Pin("X", Pin.Types.FLAG, false, 1, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("TRX", Pin.Types.BOOL, false, 3, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("TRY", Pin.Types.BOOL, false, 4, 0, Pin.PinType.VERTICAL));
            r.Pins.Add(new Pin("Y", Pin.Types.FLAG, true, 1, 6, Pin.PinType.VERTICAL));
            r.GetPin("TRX").Hide = true;
            r.GetPin("TRY").Hide = true;
            r.GetPin("X").HaveToConnect = true;
            r.GetPin("Y").HaveToConnect = true;

            r.BlockShape = BlockShapes.ROUND7;
            r.Name = "XBoard?";
            r.ImageResource = "IMG_SPECMESSAGE";
            r.Identifier = 125;
            // In RS485 records these give remote bytes 00 2F FF for output and 00 30 FF for input.
            // In the I2C input record, byte 9 receives 0x30.
            r.SrcAddress = 0xFF2F00;//register read port
            r.DestAddress = 0xFF3000;//register write port
            return r;
        }
    }

    /// <summary>
    /// A block with a single pin bound to a preset absolute address: either an input X at column 0
    /// or an output Y at column 999. YPin returns that pin whatever its name.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class FixedAddressBlock : SketchBlock
    {
        public Pin YPin
        {
            get { return (Pin)Pins[0]; }
        }

        public FixedAddressBlock()
            : base()
        {
            StartColor = Color.Gray;
            EndColor = Color.White;
            DrawPinsName = false;
            BlockShape = BlockShapes.RECTANGLE_ROUND;
            NumerableName = false;
        }

        /// <summary>
        /// True when the pin is an input, that is, when the diagram writes into the fixed address.
        /// </summary>
        public bool IsWrite()
        {
            return !((Pin)Pins[0]).Output;
        }

        /// <summary>
        /// Only an unconnected pin is flipped; the column swaps between 0 and 999 and HaveToConnect
        /// follows the new direction. The pin keeps its original name.
        /// </summary>
        public void Change()
        {
            if (!((Pin)Pins[0]).Connected)
            {
                ((Pin)Pins[0]).Output = !((Pin)Pins[0]).Output;
                if (((Pin)Pins[0]).Column == 999)
                    ((Pin)Pins[0]).Column = 0;
                else
                    ((Pin)Pins[0]).Column = 999;

                if (((Pin)Pins[0]).Output)
                    ((Pin)Pins[0]).HaveToConnect = false;
                else
                    ((Pin)Pins[0]).HaveToConnect = true;
            }
        }

        /// <summary>
        /// The address text is "VI." followed by six lowercase hex digits. Example: 0x1A2B gives
        /// "VI.001a2b". FixAllocation makes CastBlock propagation report a conflict instead of
        /// overwriting this pin.
        /// </summary>
        public static FixedAddressBlock CreateLibrary(Pin.Types type, String blockname, String name, int address, byte bit, bool output = false)
        {
            FixedAddressBlock fab = new FixedAddressBlock();
            fab.Name = name;
            fab.Pins = new ArrayList();
            if (output)
                fab.Pins.Add(new Pin("Y", type, output, 0, 999, Pin.PinType.VERTICAL));
            else
                fab.Pins.Add(new Pin("X", type, output, 0, 0, Pin.PinType.VERTICAL));
            fab.YPin.AbsoluteAddress = address;
            fab.YPin.Bit = bit;
            fab.YPin.FixAllocation = true;
            fab.YPin.Allocated = true;
            fab.YPin.Address = String.Format("VI.{0:x6}", fab.YPin.AbsoluteAddress);
            if (fab.YPin.Output)
                fab.YPin.HaveToConnect = false;
            else
                fab.YPin.HaveToConnect = true;
            return fab;
        }

        /// <summary>
        /// Does nothing when the pin is unwired; otherwise it passes the connected pin and this pin
        /// to the inherited FillAbsoluteAddressByPin.
        /// </summary>
        public override void FillAbsoluteAddress(PLC plc, ref ArrayList modules)
        {
            Pin p = (Pin)Pins[0];
            if (p.Connection != null)
            {
                FillAbsoluteAddressByPin(p.Connection, p);
            }
        }
    }

    /// <summary>
    /// A distinct type built by the same recipe as FixedAddressBlock; its factory takes output as a
    /// required argument.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class FixedCustomAddressBlock : FixedAddressBlock
    {
        public FixedCustomAddressBlock()
            : base()
        {

        }

        public static new FixedCustomAddressBlock CreateLibrary(Pin.Types type, String blockname, String name, int address, byte bit, bool output)
        {
            FixedCustomAddressBlock fab = new FixedCustomAddressBlock();
            fab.Name = name;
            fab.Pins = new ArrayList();
            if (output)
                fab.Pins.Add(new Pin("Y", type, output, 0, 999, Pin.PinType.VERTICAL));
            else
                fab.Pins.Add(new Pin("X", type, output, 0, 0, Pin.PinType.VERTICAL));
            fab.YPin.AbsoluteAddress = address;
            fab.YPin.Bit = bit;
            fab.YPin.FixAllocation = true;
            fab.YPin.Allocated = true;
            fab.YPin.Address = String.Format("VI.{0:x6}", fab.YPin.AbsoluteAddress);
            if (fab.YPin.Output)
                fab.YPin.HaveToConnect = false;
            else
                fab.YPin.HaveToConnect = true;
            return fab;
        }
    }

    /// <summary>
    /// Exposes one property of a named CodeBlock in the same program. The absolute address is
    /// resolved at fill time from the parent's buffer base plus PropertyAddress, so it follows the
    /// parent wherever the parent is placed.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class PropertyAddressBlock : FixedAddressBlock
    {
        [BinSerializable(200)]
        public string ParentIDCodeBlock;
        [BinSerializable(201)]
        public string PropertyName;
        [BinSerializable(202)]
        public int PropertyAddress;
        [BinSerializable(203)]
        public byte PropertyBit;
        [BinSerializable(204)]
        public Property.MemoryAreas MemoryArea;

        public PropertyAddressBlock()
            : base()
        {
            ParentIDCodeBlock = "";
            PropertyName = "";
            StartColor = Color.Gray;
            EndColor = Color.White;
            DrawPinsName = false;
            MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            BlockShape = BlockShapes.MOUTH_SQUARE;
            NumerableName = false;
        }

        /// <summary>
        /// A placeholder float output at address 0, shown as "PP.000000", until Fill binds it to a
        /// real property.
        /// </summary>
        public static new PropertyAddressBlock CreateLibrary()
        {
            PropertyAddressBlock fab = new PropertyAddressBlock();
            fab.Name = "Property?";
            fab.Pins = new ArrayList();
            fab.Pins.Add(new Pin("Y", Pin.Types.FLOAT, true, 0, 999, Pin.PinType.VERTICAL));
            fab.YPin.AbsoluteAddress = 0;
            fab.YPin.Bit = 0;
            fab.YPin.FixAllocation = true;
            fab.YPin.Allocated = true;
            fab.YPin.Address = String.Format("PP.{0:x6}", fab.YPin.AbsoluteAddress);
            return fab;
        }

        public void Fill(Property p, CodeBlock parentblock)
        {
            // Copies the property's type, area, offset, bit and display settings onto the block
            // and its Y pin. Example: parent "Pump1" and property "Speed" give the block name
            // "Pump1:Speed".
            PropertyName = p.Name;
            this.Name = parentblock.Name + ":" + PropertyName;
            Remark = p.Remark;
            Pin yp = GetPin("Y");
            yp.Type = p.Type;
            MemoryArea = p.MemoryArea;
            // The parent is later found by this name, which the block dialog's OK updates when
            // the parent block is renamed.
            ParentIDCodeBlock = parentblock.Name;
            PropertyAddress = p.Address;
            PropertyBit = p.Bit;
            yp.Formula = p.Formula;
            yp.InvFormula = p.InvFormula;
            yp.ZeroText = p.ZeroText;
            yp.OneText = p.OneText;
            yp.MinValue = p.MinValue;
            yp.MaxValue = p.MaxValue;
            yp.Digits = p.Digits;
            yp.EU = p.EU;
            yp.Deadband = p.Deadband;
        }

        /// <summary>
        /// Looks for the first CodeBlock in modules whose diagram has the same parent as this
        /// block's diagram and whose name matches ParentIDCodeBlock. The parent's buffer base for
        /// the chosen area plus PropertyAddress becomes the pin address. Example: setpoint base
        /// 0x1000 and PropertyAddress 6 give 0x1006.
        /// </summary>
        public override void FillAbsoluteAddress(PLC plc, ref ArrayList modules)
        {
            Pin p = (Pin)Pins[0];
            CodeBlock parentblock = null;
            foreach (Block b in modules)
            {
                if ((b is CodeBlock) && (((CodeBlock)b).Diagram.Parent.Equals(Diagram.Parent)) && b.Name == ParentIDCodeBlock)
                {
                    parentblock = (CodeBlock)b;
                    break;
                }
            }
            if (parentblock != null)
            {
                {
                    if (MemoryArea == Property.MemoryAreas.SETPOINT_AREA)
                    {
                        p.AbsoluteAddress = parentblock.PrimitiveModule.SetpointsBufferAddress + PropertyAddress;
                    }
                    else if (MemoryArea == Property.MemoryAreas.WORKBUFFER_AREA)
                    {
                        p.AbsoluteAddress = parentblock.PrimitiveModule.WorkingBufferAddress + PropertyAddress;
                    }
                    else if (MemoryArea == Property.MemoryAreas.WORKBACKUPBUFFER_AREA)
                    {
                        p.AbsoluteAddress = parentblock.PrimitiveModule.BackupWorkingBufferAddress + PropertyAddress;
                    }
                    else
                    {
                        // Any other memory area yields absolute address 0.
                        p.AbsoluteAddress = 0;
                    }
                    p.Bit = PropertyBit;
                }
                // The address is passed on to a wired pin only after the pin's own address and bit
                // have been set above.
                if (p.Connection != null)
                {
                    FillAbsoluteAddressByPin(p.Connection, p);
                }
            }
            else if (Diagram.Parent is Program)
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_PROPERTYPARENTBLOCKMISSING"), this.Name),
                                        String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code),
                                        new FBDMessageFinder(p.PinLocation, plc.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
        }
    }

}
