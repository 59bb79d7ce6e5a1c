/*
 * Defines boards for a DDCModuloWce controller. DDCModuloWceBoard holds two serialized settings,
 * an execute mask and a transmit-on-change flag, and copies them into outgoing message buffers
 * through FillPriorityMode. By default it builds no bus message. MLOUT8Wce overrides GetI2CBuffers
 * to build one 64-byte write message for its eight outputs, counting it in messages and taking its
 * start address from the shared IOPointerWce. The other subclasses only set display data and
 * points.
 */
using System;

using RalroVio.Controls;


using PLCSketch.UI;

using LorleLor;
using LorleLor.Serialization;
using LorleLor.Protocols;
using PLCSketch.Resources;

namespace PLCSketch
{
    #region Board classes
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class DDCModuloWceBoard : BoardBase
    {
        #region Public members

        /// <summary>
        /// Both constructors set this to 0x3FF, which has the low ten bits set. FillPriorityMode
        /// copies it into two message bytes.
        /// </summary>
        [BinSerializable(1000)]
        public ushort ExecuteMask;
        [BinSerializable(1001)]
        public bool TrasmitIfChange;

        #endregion
        public DDCModuloWceBoard()
        {
            ExecuteMask = 0x3FF;
        }
        public DDCModuloWceBoard(DDCModuloWce plc)
            : base(plc)
        {
            ExecuteMask = 0x3FF;
        }

        #region Member functions

        internal override void ShowDialog()
        {
            UIDDCModuloWceBoardProperties dlg = new UIDDCModuloWceBoardProperties(PLC as DDCModuloWce, this);
            dlg.ShowDialog();
        }

        #endregion

        /// <summary>
        /// Writes the mask into ret[index + 4] and ret[index + 5] in host byte order, and sets or
        /// clears only bit 0 of ret[index + 1]. ret must hold at least index + 6 bytes, and every
        /// other byte is left alone.
        /// </summary>
        internal void FillPriorityMode(ref byte[] ret, int index)
        {
            byte[] mask = System.BitConverter.GetBytes(ExecuteMask);

            ret[index + 4] = mask[0];
            ret[index + 5] = mask[1];
            if (TrasmitIfChange)
                ret[index + 1] |= 0x01;
            else
                ret[index + 1] &= 0xFE;
        }

        /// <summary>
        /// Base boards produce no message: null is returned, and neither messages nor address
        /// changes.
        /// </summary>
        public virtual byte[] GetI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            return null;
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class DDCWceInternalBoard : DDCModuloWceBoard
    {
        /// <summary>
        /// Shares its name, image and current with MLOUT8Wce, but adds no points and keeps the base
        /// GetI2CBuffers, so it yields no message.
        /// </summary>
        public DDCWceInternalBoard()
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            BusCurrentmA = 70;
        }
        public DDCWceInternalBoard(DDCModuloWce plc)
            : base(plc)
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = false;
            Internal = false;
            BusCurrentmA = 70;
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLOUT8Wce : DDCModuloWceBoard
    {
        public MLOUT8Wce()
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            BusCurrentmA = 70;
        }
        public MLOUT8Wce(DDCModuloWce plc)
            : base(plc)
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = false;
            Internal = false;
            BusCurrentmA = 70;

            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            // Message layout: byte 0 holds the flags, 4 and 5 the execute mask, 6 the slot and 7
            // the command. Bytes 9 to 12 hold the start output address, 13 the step, 14 the bit
            // count and 15 a value from the address pointer. Unset bytes of the 64 stay zero.
            byte[] buffer = new byte[64];
            byte[] addr = new byte[4];
            //Write memory
            buffer[0] = 0;
            buffer[0] |= 0x02;     //Write memory
            buffer[1] = 0;         //Retry
            buffer[2] = 0;         //Cycles X 10 sec
            buffer[3] = 0;         //Seconds

            // The slot is cast to a byte, keeping its low 8 bits.
            buffer[6] = (byte)Slot;
            buffer[7] = 42;     //IDLogicCode_Wce.WCE_WRITEDIGITALBYTES

            buffer[8] = 0x0; //Not used, is a command echo

            addr = System.BitConverter.GetBytes(address.DOAddress);
            buffer[9] = addr[0];   //Start output address
            buffer[10] = addr[1];
            buffer[11] = addr[2];
            buffer[12] = addr[3];
            buffer[13] = 1;     //Step
            buffer[14] = 8;     //Num of bits
            buffer[15] = address.ReadAndUpdateDOBitCount(buffer[14]);

            // This runs after byte 1 is zeroed, so byte 1 ends as 1 when TrasmitIfChange is set
            // and 0 otherwise.
            FillPriorityMode(ref buffer, 0);
            // Each call adds exactly one message to the caller's count.
            messages++;
            return buffer;
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLIO44Wce : DDCModuloWceBoard
    {
        public MLIO44Wce()
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO44_C";
            // The slot mask is set here and in the constructor that takes a plc,
            // which adds the I/O points.
            SlotMask = 0x40;
            ReadMessage = true;
            WriteMessage = true;

        }
        public MLIO44Wce(DDCModuloWce plc)
            : base(plc)
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            ReadMessage = true;
            WriteMessage = true;
            Image = "IMG_PLC_IO44_C";
            SlotMask = 0x40;

            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }
    }
    #endregion
}
