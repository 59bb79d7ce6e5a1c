/*
 * Describes a board with four digital inputs and four digital outputs, set up like the eight-input
 * board but with a different data-buffer filter mask. Its GetDDCXI2CBuffers override builds a
 * single 64-byte message descriptor. The descriptor targets the DO address held by the shared
 * IOPointerWce, and the override adds one to the caller's message count.
 */
using System;
using System.Xml.Serialization;
using System.Text;

using System.Reflection.Emit;
using PLCSketch.UI;
using LorleLor.Serialization;
using DataLoggers;
using System.Drawing;
using LorleLor.Protocols;

using System.ServiceModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardIO44 : SmartBoard
    {
        public MLSmartBoardIO44()
        {
            
            Image = "IMG_PLC_IO44_C";
            BoardID = 5;
        }
        public MLSmartBoardIO44(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Name = "ML-IO44";
            Remark = "4 Ingressi Digitali e 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 5;
            Image = "IMG_PLC_IO44_C";
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            FsI2C_Filter = 0x00;
            AllFsGeneralFilter = 16;
            // 0x4B differs from the eight-input board's 0x43 only in bit 3. FillBuffersSpecialized
            // stores it low byte first, giving 0x4B in ConfigDeviceBuffer byte 4 and 0x00 in byte
            // 5.
            AllFsDataBufOK_Filter = 0x4B;
            FillBuffersSpecialized();
        }
        public override byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            int i = 0;
            byte[] ret = new byte[64];
            byte[] doaddress = new byte[4];
            ret[i] = 0x00;
            ret[0] |= 0x02;
            ret[1 + i] = 0x00;
            ret[2 + i] = 0x00;
            ret[3 + i] = 0x00;
            ret[6 + i] = (byte)(this.Slot);
            ret[7 + i] = 42;
            ret[8 + i] = 00;
            // BitConverter uses host byte order, so on a little-endian machine bytes 9 to 12 carry
            // the DO address low byte first.
            doaddress = BitConverter.GetBytes(address.DOAddress);
            ret[9 + i] = doaddress[0]; ;
            ret[10 + i] = doaddress[1]; ;
            ret[11 + i] = doaddress[2];
            ret[12 + i] = doaddress[3];
            ret[13 + i] = 0x01;
            ret[14 + i] = 0x04;
            // Byte 14 holds this board's output count, 4, which is handed to
            // ReadAndUpdateDOBitCount; the byte it returns becomes byte 15.
            ret[15 + i] = (address.ReadAndUpdateDOBitCount(ret[14]));
            // FillPriorityMode writes ExecuteMask into bytes 4 and 5 and sets or clears bit 0 of
            // byte 1. It has to run after byte 1 is zeroed above, or that bit would be cleared
            // again.
            FillPriorityMode(ref ret, i);
            messages++;
            return ret;

        }
    }
}
