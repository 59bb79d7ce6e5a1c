/*
 * Builds the configuration bytes for a diagram block in one of five MoveDataTypes variants, with
 * all state kept in PrimitiveModule.ConfigurationBuffer. Byte 8 holds the variant code in bits 2–5
 * and an array flag in bit 0; bytes 9–25 hold 16-bit addresses and one-hot bit masks written by
 * write-only properties. CreateForLibrary builds the pin set for a variant, then sets
 * MoveDataType, whose setter resizes the buffer through RebuildBuffers to 17 bytes for MOVE or 26
 * for the others. AnalyzePinAndFillCfgBuffer later reads the pins, puts DummyTrueAddress and
 * DummyTrueBit in place of hidden ones, checks table lengths and reports failures through
 * App.AddError. SampleAndHoldBlockSA reuses the same layout as a clocked variant with a one-byte
 * table.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Keeps no fields of its own: the variant is decoded from byte 8 on every read, so the buffer
	/// must hold at least 9 bytes before MoveDataType is used, and bytes 17–25 exist only once the
	/// buffer has been sized for a variant other than MOVE.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class MoveDataBlockSA : CodeBlock
    {
        /// <summary>
        /// Starts with a zeroed 32-byte buffer, which decodes as MOVE because byte 8 is 0; the
        /// buffer only gets its variant's length when MoveDataType is set or
        /// AnalyzePinAndFillCfgBuffer runs.
        /// </summary>
        public MoveDataBlockSA()
        {
            // first initialization of variables
            PrimitiveModule.ConfigurationBuffer = new byte[32];			
            // These inherited values are zeroed here; AnalyzePinAndFillCfgBuffer sets QuantumTime
            // to 0 again on every run.
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            PrimitiveModule.ISC = 0x07;

            Help1 = "intro_movememory.htm";
            Help2 = "configuration_movememory.htm";
            Help3 = "";
        }

        /// <summary>
        /// Resizes the buffer to what the stored variant needs while keeping the overlapping
        /// prefix. 26 bytes reach MaskS2 at index 25; 17 bytes end at TableLen at index 16. Growing
        /// 17 to 26 leaves bytes 17–25 zero, and shrinking 32 to 26 drops bytes 26–31.
        /// </summary>
        protected void RebuildBuffers()
        {
            int newlength = 0;
            // Every variant except MOVE writes the clock, S1 and S2 slots at bytes 17–25, so only
            // MOVE gets the shorter buffer; an unknown code also decodes as MOVE and gets 17.
            if ((MoveDataType == MoveDataTypes.MOVECLOCKED) ||
                (MoveDataType == MoveDataTypes.MOVECLOCKEDONE) ||
                (MoveDataType == MoveDataTypes.TABLESEQUENCER) ||
                (MoveDataType == MoveDataTypes.FILLER))
            {
                newlength = 26;
            }
            else
            {
                newlength = 17;
            }

            byte[] mtmp = new byte[newlength];
            if (PrimitiveModule.ConfigurationBuffer != null)
            {
                // Copies index by index up to the new length and skips indices past the old
                // length, which stay zero; byte 8 is always inside both lengths, so the variant
                // code and array flag survive any resize.
                for (int i = 0; i < newlength; i++)
                {
                    if (i < PrimitiveModule.ConfigurationBuffer.Length)
                    {
                        mtmp[i] = PrimitiveModule.ConfigurationBuffer[i];
                    }
                }
            }
            // The array reference is replaced, so a reference to the old buffer held elsewhere no
            // longer sees later writes.
            PrimitiveModule.ConfigurationBuffer = mtmp;
        }

        /// <summary>
        /// Maps between the enum and the code in bits 2–5 (mask 0x3C) of byte 8; the enum's numbers
        /// 0–4 are not what is stored.
        /// </summary>
        public MoveDataTypes MoveDataType
        {
            get
            {
                // For example, byte 8 = 0x25 masks to 0x24 and reads as MOVECLOCKED; the set bit 0
                // is ignored.
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x3C) == 0x00)
                    return MoveDataTypes.MOVE;
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x3C) == 0x24)
                    return MoveDataTypes.MOVECLOCKED;
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x3C) == 0x04)
                    return MoveDataTypes.MOVECLOCKEDONE;
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x3C) == 0x0C)
                    return MoveDataTypes.TABLESEQUENCER;
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x3C) == 0x14)
                    return MoveDataTypes.FILLER;
                // Any other code in bits 2–5, such as 0x08, falls back to MOVE.
                return MoveDataTypes.MOVE; 
            }
            set
            {
                // 0xC3 keeps bits 0, 1, 6 and 7 and clears only the code bits, so the array flag
                // survives a variant change; a value outside the enum leaves bits 2–5 clear, which
                // reads back as MOVE.
                PrimitiveModule.ConfigurationBuffer[8] &= 0xC3;
                switch (value)
                {
                    // ORing 0x00 changes nothing, since the clear above already wrote the MOVE
                    // code.
                    case MoveDataTypes.MOVE: PrimitiveModule.ConfigurationBuffer[8] |= 0x00; break;
                    case MoveDataTypes.MOVECLOCKED: PrimitiveModule.ConfigurationBuffer[8] |= 0x24; break;
                    case MoveDataTypes.MOVECLOCKEDONE: PrimitiveModule.ConfigurationBuffer[8] |= 0x04; break;
                    case MoveDataTypes.TABLESEQUENCER: PrimitiveModule.ConfigurationBuffer[8] |= 0x0C; break;
                    case MoveDataTypes.FILLER: PrimitiveModule.ConfigurationBuffer[8] |= 0x14; break;
                }

                // Resizing after writing the code lets RebuildBuffers read the new variant;
                // switching from MOVE to a clocked variant grows the buffer to 26 so the CLK, S1
                // and S2 setters have room.
                RebuildBuffers();
            }
        }
        /// <summary>
        /// Stores the low 16 bits of the address at bytes 9–10 in BitConverter's platform byte
        /// order; on a little-endian machine 0x1234 becomes 0x34 at index 9 and 0x12 at index 10,
        /// and higher bits are dropped.
        /// </summary>
        public int AddressE
        {
            set
            {
                int index = 9;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        /// <summary>
        /// Turns a bit number into a one-hot mask at byte 11: bit 3 gives 0x08. Bit 8 gives 256,
        /// which the byte cast turns into 0.
        /// </summary>
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[11] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Clock address at bytes 17–18; this slot and the S1 and S2 slots lie past the end of the
        /// 17-byte MOVE buffer, where a write throws IndexOutOfRangeException.
        /// </summary>
        public int AddressCLK
        {
            set
            {
                int index = 17;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        /// <summary>
        /// One-hot clock mask at byte 19, built the same way as MaskE.
        /// </summary>
        public byte MaskCLK
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[19] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Source address at bytes 12–13, stored the same way as AddressE.
        /// </summary>
        public int AddressX
        {
            set
            {
                int index = 12;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        /// <summary>
        /// Destination address at bytes 14–15; TABLESEQUENCER stores the Y pin here and FILLER the
        /// TBL pin.
        /// </summary>
        public int AddressY
        {
            set
            {
                int index = 14;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        /// <summary>
        /// S1 address at bytes 20–21, with its mask at byte 22.
        /// </summary>
        public int AddressS1
        {
            set
            {
                int index = 20;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        public byte MaskS1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[22] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// S2 address at bytes 23–24, with its mask at byte 25, the last byte of the 26-byte
        /// buffer.
        /// </summary>
        public int AddressS2
        {
            set
            {
                int index = 23;
                byte[] tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
            }
        }
        public byte MaskS2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[25] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Table length in bytes at index 16, the last byte of the MOVE buffer; callers cast
        /// ByteLen only after checking it lies in 1–10 or 1–255.
        /// </summary>
        public byte TableLen
        {
            set
            {
                int index = 16;
                PrimitiveModule.ConfigurationBuffer[index] = value;
            }
        }

        /// <summary>
        /// Turns the current pins into configuration bytes. It first resizes the buffer for the
        /// stored variant so every setter below finds its index, then recomputes the flag bits.
        /// When a length check fails it adds an error and leaves the X, Y and table length bytes
        /// holding whatever they held before.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            RebuildBuffers();
            QuantumTime = 0;
            // 0xFC clears bits 0 and 1 but keeps the variant code in bits 2–5; bit 0 is set again
            // below only when the table pin is a bit or byte array.
            PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;

            //Applico condizione di abilitazione
			Pin p = GetPin("E");
			
            // A hidden enable pin gets DummyTrueAddress and DummyTrueBit in bytes 9–11, and the
            // same values are written back onto the pin as well.
            if (p.Hide)
            {
                AddressE = DummyTrueAddress;
                MaskE = DummyTrueBit;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
			    AddressE = p.AbsoluteAddress;
			    MaskE = p.Bit;
            }

            // The case comes from the code in byte 8, not from which pins exist; each case writes
            // only the slots its variant uses.
            switch(MoveDataType)
            {
                case MoveDataTypes.MOVE:
                    {
			            //Condizionamento dei blocchi
                        Pin p1=GetPin("TBLX");
                        Pin p2=GetPin("TBLY");
                        // MOVE accepts tables of 1 to 10 bytes whose source and destination
                        // lengths match.
                        int ArraySize=10;

                        //Controllo dati di ingresso
                        if ((p1.ByteLen>0) && (p1.ByteLen<=ArraySize) && (p1.ByteLen == p2.ByteLen))
                        {
                             // TableLen is written only after the range check, so the byte cast
                             // cannot overflow.
                             TableLen=(byte)p1.ByteLen;
                             AddressX=p1.AbsoluteAddress;
                             AddressY=p2.AbsoluteAddress;
                            // Masking with DIMENS isolates the pin's dimension; in MOVE the array
                            // flag is set only when the length check passed.
                            if((((p1.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
                               (((p1.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
                            {
                                PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
                            }
                        }
                        else
                        {
                            //Errore: array troppo lungo
                            if (p1.ByteLen>ArraySize)
                            {
                                // A length above 10 gets the too-long message with the limit
                                // filled in; every other failure, including a zero length or
                                // unequal lengths, is reported as a mismatch at the TBLX pin's
                                // location with the PLC, program and diagram names as context.
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_ARRAYTOOLONG"),ArraySize.ToString()), 
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                     ((Program)Diagram.Parent).PLC.Name,
                                                                     ((Program)Diagram.Parent).PLC.Code,
                                                                     ((Program)Diagram.Parent).Name,
                                                                     this.Diagram.Name), 
                                                        new FBDMessageFinder(p1.PinLocation, 
                                                                             ((Program)Diagram.Parent).PLC.Name,
                                                                             ((Program)Diagram.Parent).Name,
                                                                             this.Diagram.Name)));
                            }
                            //Errore: array non la stessa lunghezza
                            else
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"), 
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                     ((Program)Diagram.Parent).PLC.Name,
                                                                     ((Program)Diagram.Parent).PLC.Code,
                                                                     ((Program)Diagram.Parent).Name,
                                                                     this.Diagram.Name), 
                                                        new FBDMessageFinder(p1.PinLocation, 
                                                                             ((Program)Diagram.Parent).PLC.Name,
                                                                             ((Program)Diagram.Parent).Name,
                                                                             this.Diagram.Name)));
                            }
                        }
                    }
                    break;
                case MoveDataTypes.MOVECLOCKED:
                    {
			            //Condizionamento dei blocchi
			            p = GetPin("START");
                        // START feeds the clock slot; unlike S1 and S2, a hidden START pin gets
                        // the dummy values in the buffer only, not on the pin.
                        if (p.Hide)
                        {
                            AddressCLK = DummyTrueAddress;
                            MaskCLK = DummyTrueBit;
                        }
                        else
                        {
                            AddressCLK = p.AbsoluteAddress;
				            MaskCLK = p.Bit;
                        }
                
			            p = GetPin("TBLX");
			            Pin p_TBLY = GetPin("TBLY");
			            // Here the array flag depends only on TBLX's dimension and is set whether
			            // or not the length check below passes.
			            if((((p.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
				            (((p.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
			            {
				            PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
			            }
			
			            // S1 and S2 follow the same hidden-pin rule as E, writing the dummy values
			            // to both buffer and pin.
			            p = GetPin("S1");
                        if (p.Hide)
                        {
                            AddressS1 = DummyTrueAddress;
				            MaskS1 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS1 = p.AbsoluteAddress;
				            MaskS1 = p.Bit;
                        }

			            p = GetPin("S2");
                        if (p.Hide)
                        {
                            AddressS2 = DummyTrueAddress;
				            MaskS2 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS2 = p.AbsoluteAddress;
				            MaskS2 = p.Bit;
                        }

			            // TBLX and TBLY are fetched again because p was reused for S1 and S2.
			            p = GetPin("TBLX");
			            p_TBLY = GetPin("TBLY");
                        int ArraySize=10;

                        // Same 1–10 limit and length match as MOVE, with the same two error
                        // messages.
                        if ((p.ByteLen>0) && (p.ByteLen<=ArraySize) && (p.ByteLen == p_TBLY.ByteLen))
                        {
                            TableLen=(byte)p.ByteLen;
                            AddressX=p.AbsoluteAddress;
                            AddressY=p_TBLY.AbsoluteAddress;
                        }
                        else
                        {
                            //Errore: array troppo lungo
                            if (p.ByteLen>ArraySize)
                            {
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_ARRAYTOOLONG"),ArraySize.ToString()), 
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                     ((Program)Diagram.Parent).PLC.Name,
                                                                     ((Program)Diagram.Parent).PLC.Code,
                                                                     ((Program)Diagram.Parent).Name,
                                                                     this.Diagram.Name), 
                                                        new FBDMessageFinder(p.PinLocation, 
                                                                             ((Program)Diagram.Parent).PLC.Name,
                                                                             ((Program)Diagram.Parent).Name,
                                                                             this.Diagram.Name)));
                            }
                            //Errore: array non la stessa lunghezza
                            else
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"), 
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                     ((Program)Diagram.Parent).PLC.Name,
                                                                     ((Program)Diagram.Parent).PLC.Code,
                                                                     ((Program)Diagram.Parent).Name,
                                                                     this.Diagram.Name), 
                                                        new FBDMessageFinder(p.PinLocation, 
                                                                             ((Program)Diagram.Parent).PLC.Name,
                                                                             ((Program)Diagram.Parent).Name,
                                                                             this.Diagram.Name)));
                            }
                        }
                    }
                    break;
                case MoveDataTypes.MOVECLOCKEDONE:
                    {
			            //Condizionamento dei blocchi
			            p = GetPin("CLK");
                        // Takes the clock from a pin named CLK rather than START; the rest matches
                        // MOVECLOCKED except the length limit.
                        if (p.Hide)
                        {
                            AddressCLK = DummyTrueAddress;
                            MaskCLK = DummyTrueBit;
                        }
                        else
                        {
                            AddressCLK = p.AbsoluteAddress;
				            MaskCLK = p.Bit;
                        }

			            p = GetPin("TBLX");
			            Pin p_TBLY = GetPin("TBLY");
			            if((((p.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
				            (((p.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
			            {
				            PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
			            }
			
			            p = GetPin("S1");
                        if (p.Hide)
                        {
                            AddressS1 = DummyTrueAddress;
				            MaskS1 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS1 = p.AbsoluteAddress;
				            MaskS1 = p.Bit;
                        }

			            p = GetPin("S2");
                        if (p.Hide)
                        {
                            AddressS2 = DummyTrueAddress;
				            MaskS2 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS2 = p.AbsoluteAddress;
				            MaskS2 = p.Bit;
                        }

                        // The table pins are fetched again because p now refers to S2.
                        p = GetPin("TBLX");
                        p_TBLY = GetPin("TBLY");
                        // Allows up to 255 bytes, the largest value TableLen can hold, and reports
                        // every failure, including a length over 255, as a mismatch.
                        if ((p.ByteLen>0) && (p.ByteLen<=255) && (p.ByteLen == p_TBLY.ByteLen))
                        {
                            TableLen=(byte)p.ByteLen;
                            AddressX=p.AbsoluteAddress;
                            AddressY=p_TBLY.AbsoluteAddress;
                        }
                        else
                        {
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"), 
                                                   String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                 ((Program)Diagram.Parent).PLC.Name,
                                                                 ((Program)Diagram.Parent).PLC.Code,
                                                                 ((Program)Diagram.Parent).Name,
                                                                 this.Diagram.Name), 
                                                   new FBDMessageFinder(p.PinLocation, 
                                                                        ((Program)Diagram.Parent).PLC.Name,
                                                                        ((Program)Diagram.Parent).Name,
                                                                        this.Diagram.Name)));
                        }
                    }
                    break;
                case MoveDataTypes.TABLESEQUENCER:
                    {
			            //Condizionamento dei blocchi
			            p = GetPin("CLK");
                        if (p.Hide)
                        {
                            AddressCLK = DummyTrueAddress;
                            MaskCLK = DummyTrueBit;
                        }
                        else
                        {
                            AddressCLK = p.AbsoluteAddress;
				            MaskCLK = p.Bit;
                        }
                        
                        // This variant has a single table pin, TBL, whose dimension alone sets the
                        // array flag.
                        p = GetPin("TBL");
			            if((((p.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
				            (((p.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
			            {
				            PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
			            }
                       
                        p = GetPin("S1");
                        if (p.Hide)
                        {
                            AddressS1 = DummyTrueAddress;
				            MaskS1 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS1 = p.AbsoluteAddress;
				            MaskS1 = p.Bit;
                        }

			            p = GetPin("S2");
                        if (p.Hide)
                        {
                            AddressS2 = DummyTrueAddress;
				            MaskS2 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS2 = p.AbsoluteAddress;
				            MaskS2 = p.Bit;
                        }

                        // Only TBL's length is checked (1–255); it goes to the X slot, and the Y
                        // pin's address is read and stored only after the check passes.
                        p = GetPin("TBL");
                        if ((p.ByteLen>0) && (p.ByteLen<=255))
                        {
                            TableLen=(byte)p.ByteLen;
                            AddressX=p.AbsoluteAddress;
                            p = GetPin("Y");
                            AddressY=p.AbsoluteAddress;
                        }
                        else
                        {
                            // A zero or oversized TBL length is reported with the undefined-array
                            // message at TBL's location, since p still refers to TBL here.
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"), 
                                                   String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                 ((Program)Diagram.Parent).PLC.Name,
                                                                 ((Program)Diagram.Parent).PLC.Code,
                                                                 ((Program)Diagram.Parent).Name,
                                                                 this.Diagram.Name), 
                                                   new FBDMessageFinder(p.PinLocation, 
                                                                        ((Program)Diagram.Parent).PLC.Name,
                                                                        ((Program)Diagram.Parent).Name,
                                                                        this.Diagram.Name)));
                        }
                    }
                    break;
                case MoveDataTypes.FILLER:
                    {
			            //Condizionamento dei blocchi
			            p = GetPin("CLK");
                        if (p.Hide)
                        {
                            AddressCLK = DummyTrueAddress;
                            MaskCLK = DummyTrueBit;
                        }
                        else
                        {
                            AddressCLK = p.AbsoluteAddress;
				            MaskCLK = p.Bit;
                        }
                        
                        // Same clock, array flag and S1/S2 handling as TABLESEQUENCER.
                        p = GetPin("TBL");
			            if((((p.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
				            (((p.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
			            {
				            PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
			            }
                       
                        p = GetPin("S1");
                        if (p.Hide)
                        {
                            AddressS1 = DummyTrueAddress;
				            MaskS1 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS1 = p.AbsoluteAddress;
				            MaskS1 = p.Bit;
                        }

			            p = GetPin("S2");
                        if (p.Hide)
                        {
                            AddressS2 = DummyTrueAddress;
				            MaskS2 = DummyTrueBit;
                            p.AbsoluteAddress = DummyTrueAddress;
                            p.Bit = DummyTrueBit;
                        }
                        else
                        {
			                AddressS2 = p.AbsoluteAddress;
				            MaskS2 = p.Bit;
                        }

                        p = GetPin("TBL");
                        if ((p.ByteLen>0) && (p.ByteLen<=255))
                        {
                            TableLen=(byte)p.ByteLen;
                            // Wiring is the reverse of TABLESEQUENCER: TBL goes to the Y slot and
                            // the X pin to the X slot, with the same 1–255 check on TBL.
                            AddressY=p.AbsoluteAddress;
                            p = GetPin("X");
                            AddressX=p.AbsoluteAddress;
                        }
                        else
                        {
                            // As in TABLESEQUENCER, the error points at TBL because p still refers
                            // to it.
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"), 
                                                   String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), 
                                                                 ((Program)Diagram.Parent).PLC.Name,
                                                                 ((Program)Diagram.Parent).PLC.Code,
                                                                 ((Program)Diagram.Parent).Name,
                                                                 this.Diagram.Name), 
                                                   new FBDMessageFinder(p.PinLocation, 
                                                                        ((Program)Diagram.Parent).PLC.Name,
                                                                        ((Program)Diagram.Parent).Name,
                                                                        this.Diagram.Name)));
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Builds a fresh palette block: enable pin E, the pins of the variant, a name and a
        /// buffer, then MoveDataType. The type must be set last because each buffer assignment
        /// replaces the array with zeros; the setter then writes the code into byte 8 and resizes
        /// the buffer.
        /// </summary>
        public static MoveDataBlockSA CreateForLibrary(MoveDataTypes type)
        {
            MoveDataBlockSA b = new MoveDataBlockSA();
            b.Pins = new ArrayList();
            b.Pins.Clear();
            // Every variant starts with E, which AnalyzePinAndFillCfgBuffer maps to bytes 9–11.
            b.Pins.Add(new Pin("E", Pin.Types.Input, false, 3, 0, Pin.PinType.Normal));

            switch (type)
            {
                case MoveDataTypes.MOVE:
                    {
                        // Only TBLY is flagged HaveToConnect; TBLX is not.
                        b.Pins.Add(new Pin("TBLX", Pin.Types.Undefined, false, 0, 0, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("TBLY", Pin.Types.Undefined, true, 0, 3, Pin.PinType.Normal));
                        b.GetPin("TBLY").HaveToConnect = true;
                        b.Name = "Move?";
                        // MOVE's buffer already has its final 17 bytes, while the 32-byte buffers
                        // of the other variants are cut to 26 when the type is set below.
                        b.PrimitiveModule.ConfigurationBuffer = new byte[17];
                    }
                    break;
                case MoveDataTypes.MOVECLOCKED:
                    {
                        b.Pins.Add(new Pin("START", Pin.Types.Input, false, 2, 0, Pin.PinType.Out_Clock));
                        b.Pins.Add(new Pin("TBLX", Pin.Types.Undefined, false, 0, 0, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("TBLY", Pin.Types.Undefined, true, 0, 3, Pin.PinType.Normal));
                        b.GetPin("TBLY").HaveToConnect = true;
                        b.Pins.Add(new Pin("S1", Pin.Types.Input, true, 2, 3, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("S2", Pin.Types.Input, true, 3, 3, Pin.PinType.Normal));
                        b.Name = "Move?";
                        b.PrimitiveModule.ConfigurationBuffer = new byte[32];
                    }
                    break;
                case MoveDataTypes.MOVECLOCKEDONE:
                    {
                        b.Pins.Add(new Pin("CLK", Pin.Types.Input, false, 2, 0, Pin.PinType.Out_Clock));
                        b.Pins.Add(new Pin("TBLX", Pin.Types.Undefined, false, 0, 0, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("TBLY", Pin.Types.Undefined, true, 0, 3, Pin.PinType.Normal));
                        b.GetPin("TBLY").HaveToConnect = true;
                        b.Pins.Add(new Pin("S1", Pin.Types.Input, true, 2, 3, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("S2", Pin.Types.Input, true, 3, 3, Pin.PinType.Normal));
                        b.Name = "Move?";
                        b.PrimitiveModule.ConfigurationBuffer = new byte[32];
                    }
                    break;
                case MoveDataTypes.TABLESEQUENCER:
                    {
                        b.Pins.Add(new Pin("CLK", Pin.Types.Input, false, 2, 0, Pin.PinType.Out_Clock));
                        b.Pins.Add(new Pin("TBL", Pin.Types.Undefined, false, 0, 0, Pin.PinType.Normal));
                        // TBL, not the Y output, is the pin flagged HaveToConnect here.
                        b.Pins.Add(new Pin("Y", Pin.Types.Output, true, 0, 3, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("S1", Pin.Types.Input, true, 2, 3, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("S2", Pin.Types.Input, true, 3, 3, Pin.PinType.Normal));
                        b.GetPin("TBL").HaveToConnect = true;
                        b.Name = "TableSequencer?";
                        b.PrimitiveModule.ConfigurationBuffer = new byte[32];
                    }
                    break;
                case MoveDataTypes.FILLER:
                    {
                        b.Pins.Add(new Pin("CLK", Pin.Types.Input, false, 2, 0, Pin.PinType.Out_Clock));
                        // X is declared as an Output pin and TBL is the pin flagged HaveToConnect,
                        // the reverse of TABLESEQUENCER.
                        b.Pins.Add(new Pin("X", Pin.Types.Output, false, 0, 0, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("TBL", Pin.Types.Undefined, true, 0, 3, Pin.PinType.Normal));
                        b.GetPin("TBL").HaveToConnect = true;
                        b.Pins.Add(new Pin("S1", Pin.Types.Input, true, 2, 3, Pin.PinType.Normal));
                        b.Pins.Add(new Pin("S2", Pin.Types.Input, true, 3, 3, Pin.PinType.Normal));
                        b.Name = "Filler?";
                        b.PrimitiveModule.ConfigurationBuffer = new byte[32];
                    }
                    break;
            }
            b.MoveDataType=type;
            b.BlockShape =  RalroVio.Controls.Drawable.BlockShapes.Rectangular;
            return b;
        }

        /// <summary>
        /// These numbers only name variants in code; the stored form is the code in byte 8 that
        /// MoveDataType maps to and from.
        /// </summary>
        public enum MoveDataTypes : int
        {
            MOVE = 0,
            MOVECLOCKED = 1,
            MOVECLOCKEDONE = 2,
            TABLESEQUENCER = 3,
            FILLER = 4,
        }
    }

    /// <summary>
    /// Created as MOVECLOCKED and so using the 26-byte layout, but configured with a fixed one-byte
    /// table from X to Y and the clock taken from pin S.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SampleAndHoldBlockSA : MoveDataBlockSA
    {
        /// <summary>
        /// The base constructor has already run, so this repeats the same setup and assigns another
        /// fresh 32-byte buffer.
        /// </summary>
        public SampleAndHoldBlockSA()
        {
            // first initialization of variables
            PrimitiveModule.ConfigurationBuffer = new byte[32];			
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            PrimitiveModule.ISC = 0x07;

            Help1 = "intro_movememory.htm";
            Help2 = "configuration_movememory.htm";
            Help3 = "";
        }

        /// <summary>
        /// E, S1 and S2 are created hidden, so by default AnalyzePinAndFillCfgBuffer gives them the
        /// dummy address and bit. The buffer is assigned before MoveDataType, whose setter writes
        /// 0x24 into byte 8 and trims the buffer to 26 bytes.
        /// </summary>
        public static SampleAndHoldBlockSA CreateForLibrary()
        {
            SampleAndHoldBlockSA b = new SampleAndHoldBlockSA();
            b.Pins = new ArrayList();
            b.Pins.Clear();
            b.Pins.Add(new Pin("E", Pin.Types.Input, false, 3, 0, Pin.PinType.Normal));
            b.Pins.Add(new Pin("S", Pin.Types.Input, false, 2, 0, Pin.PinType.Out_Clock));
            b.Pins.Add(new Pin("X", Pin.Types.Output, false, 0, 0, Pin.PinType.Normal));
            b.Pins.Add(new Pin("Y", Pin.Types.Output, true, 0, 3, Pin.PinType.Normal));
            b.Pins.Add(new Pin("S1", Pin.Types.Input, true, 2, 3, Pin.PinType.Normal));
            b.Pins.Add(new Pin("S2", Pin.Types.Input, true, 3, 3, Pin.PinType.Normal));
            b.GetPin("E").Hide = true;
            b.GetPin("S1").Hide = true;
            b.GetPin("S2").Hide = true;
            b.Name = "SH?";
            b.PrimitiveModule.ConfigurationBuffer = new byte[32];
            b.MoveDataType=MoveDataTypes.MOVECLOCKED;
            b.BlockShape =  RalroVio.Controls.Drawable.BlockShapes.Rectangular;            
            return b;
        }

        /// <summary>
        /// Replaces the base analysis with one fixed path: it does not switch on MoveDataType,
        /// checks no lengths and adds no errors.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Sizes the buffer by the stored code; with MOVECLOCKED set at creation this gives 26
            // bytes, which the CLK, S1 and S2 writes below need.
            RebuildBuffers();
            QuantumTime = 0;
            PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;

            //Applico condizione di abilitazione
            Pin p = GetPin("E");

            if (p.Hide)
            {
                AddressE = DummyTrueAddress;
                MaskE = DummyTrueBit;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
                AddressE = p.AbsoluteAddress;
                MaskE = p.Bit;
            }

            //Condizionamento dei blocchi
            p = GetPin("S");

            // Pin S fills the clock slot; a hidden S sets only the buffer bytes, not the pin.
            if (p.Hide)
            {
                AddressCLK = DummyTrueAddress;
                MaskCLK = DummyTrueBit;
            }
            else
            {
                AddressCLK = p.AbsoluteAddress;
                MaskCLK = p.Bit;
            }

            p = GetPin("X");
            Pin p_Y = GetPin("Y");
            // The array flag comes from X's dimension, as TBLX's does in the base class.
            if((((p.Type & Pin.Types.DIMENS) == Pin.Types.BIT_ARRAY)) || 
				(((p.Type & Pin.Types.DIMENS) == Pin.Types.BYTE_ARRAY)))
			{
				PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
			}

            p = GetPin("S1");
            if (p.Hide)
            {
                AddressS1 = DummyTrueAddress;
                MaskS1 = DummyTrueBit;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
                AddressS1 = p.AbsoluteAddress;
                MaskS1 = p.Bit;
            }

            p = GetPin("S2");
            if (p.Hide)
            {
                AddressS2 = DummyTrueAddress;
                MaskS2 = DummyTrueBit;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
                AddressS2 = p.AbsoluteAddress;
                MaskS2 = p.Bit;
            }

			p = GetPin("X");
			p_Y = GetPin("Y");
            // The table length is fixed at 1 whatever the widths of X and Y; only their addresses
            // are taken from the pins.
            TableLen = 1;
            AddressX = p.AbsoluteAddress;
			AddressY = p_Y.AbsoluteAddress;
        }
	}
}
