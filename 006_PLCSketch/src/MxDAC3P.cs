/*
 * Base for the four-output three-point boards. It keeps its settings inside TargetBuffer from byte
 * 13 on: byte 13 holds eight alignment flags, and bytes 14 to 21 hold four 16-bit TC values. Both
 * constructors set HaveToWriteCfg and every flag and TC. A new board therefore starts with every
 * TC at 12000 and byte 13 at 0xAA, with only the Align0x bits set. ShowDialog opens the property
 * window for this instance.
 */
using LorleLor;
using System;
using LorleLor.Serialization;
using LorleLor.Protocols;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MxDAC3P : DACBoard 
    {
        public MxDAC3P()
        {
            // Every setter below writes straight into TargetBuffer, so the buffer must already be
            // allocated when this body runs; together the setters define byte 13 and bytes 14 to
            // 21 completely.
            HaveToWriteCfg = true;
            Name            = "ML-DAC4-3P";
            Remark          = "4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
            BusCurrentmA    = 70;
            TC1             = 12000;
            TC2             = 12000;
            TC3             = 12000;
            TC4             = 12000;
            Align01         = true;
            Align02         = true;
            Align03         = true;
            Align04         = true;
            Align1001       = false;
            Align1002       = false;
            Align1003       = false;
            Align1004       = false;

        }
        /// <summary>
        /// This constructor adds no outputs itself; MRDAC43P and MLDAC43P add their four after it
        /// returns.
        /// </summary>
        public MxDAC3P(PLC plc):base(plc)
        {
            HaveToWriteCfg  = true;
            Name            = "ML-DAC4-3P";
            Remark          = "4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
            BusCurrentmA    = 70; 
            TC1             = 12000;
            TC2             = 12000;
            TC3             = 12000;
            TC4             = 12000;
            Align01         = true;
            Align02         = true;
            Align03         = true;
            Align04         = true;
            Align1001       = false;
            Align1002       = false;
            Align1003       = false;
            Align1004       = false;
        }
        
        /// <summary>
        /// The flags alternate in byte 13: Align1001 is bit 0, Align01 bit 1, Align1002 bit 2, and
        /// so on up to Align04 at bit 7. Each clear mask is the complement of its set mask, for
        /// example 0x04 and 0xFB, so changing one flag keeps the other seven.
        /// </summary>
        public bool Align1001
        {
            get { return (TargetBuffer[13 + 0] & 0x01) == 0x01; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x01;
                else       TargetBuffer[13 + 0] &= 0xFE;
            }
        }
        public bool Align01
        {
            get { return (TargetBuffer[13 + 0] & 0x02) == 0x02; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x02;
                else TargetBuffer[13 + 0] &= 0xFD;
            }
        }
        public bool Align1002
        {
            get { return (TargetBuffer[13 + 0] & 0x04) == 0x04; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x04;
                else TargetBuffer[13 + 0] &= 0xFB;
            }
        }
        public bool Align02
        {
            get { return (TargetBuffer[13 + 0] & 0x08) == 0x08; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x08;
                else TargetBuffer[13 + 0] &= 0xF7;
            }
        }
        public bool Align1003
        {
            get { return (TargetBuffer[13 + 0] & 0x10) == 0x10; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x10;
                else TargetBuffer[13 + 0] &= 0xEF;
            }
        }
        public bool Align03
        {
            get { return (TargetBuffer[13 + 0] & 0x20) == 0x20; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x20;
                else TargetBuffer[13 + 0] &= 0xDF;
            }
        }
        public bool Align1004
        {
            get { return (TargetBuffer[13 + 0] & 0x40) == 0x40; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x40;
                else TargetBuffer[13 + 0] &= 0xBF;
            }
        }
        public bool Align04
        {
            get { return (TargetBuffer[13 + 0] & 0x80) == 0x80; }
            set
            {
                if (value) TargetBuffer[13 + 0] |= 0x80;
                else TargetBuffer[13 + 0] &= 0x7F;
            }
        }
        /// <summary>
        /// TC1 uses bytes 14 and 15. The value 12000 is 0x2EE0 and is stored as 0xE0 then 0x2E on a
        /// little-endian host; the getter rebuilds it from the same two bytes in the same order, so
        /// a read returns what was written.
        /// </summary>
        public ushort TC1
        {
            get { return BitConverter.ToUInt16(new byte[] { TargetBuffer[13 + 1], TargetBuffer[13 + 2] }, 0); }
            set
            {
                byte[] data = BitConverter.GetBytes(value);
                TargetBuffer[13 + 1] = data[0];
                TargetBuffer[13 + 2] = data[1];
            }
        }
        /// <summary>
        /// Each TC sits two bytes after the one before it, so TC2 uses bytes 16 and 17, TC3 bytes
        /// 18 and 19, and TC4 bytes 20 and 21.
        /// </summary>
        public ushort TC2
        {
            get { return BitConverter.ToUInt16(new byte[] { TargetBuffer[13 + 3], TargetBuffer[13 + 4] }, 0); }
            set
            {
                byte[] data = BitConverter.GetBytes(value);
                TargetBuffer[13 + 3] = data[0];
                TargetBuffer[13 + 4] = data[1];
            }
        }
        public ushort TC3
        {
            get { return BitConverter.ToUInt16(new byte[] { TargetBuffer[13 + 5], TargetBuffer[13 + 6] }, 0); }
            set
            {
                byte[] data = BitConverter.GetBytes(value);
                TargetBuffer[13 + 5] = data[0];
                TargetBuffer[13 + 6] = data[1];
            }
        }
        public ushort TC4
        {
            get { return BitConverter.ToUInt16(new byte[] { TargetBuffer[13 + 7], TargetBuffer[13 + 8] }, 0); }
            set
            {
                byte[] data = BitConverter.GetBytes(value);
                TargetBuffer[13 + 7] = data[0];
                TargetBuffer[13 + 8] = data[1];
            }
        }


        /// <summary>
        /// Opens the three-point property dialog modally, passing the owning PLC and this board.
        /// </summary>
        internal override void ShowDialog()
        {
            UI.UIDAC3PBoardProperties ui = new PLCSketch.UI.UIDAC3PBoardProperties(PLC, this);
            ui.ShowDialog();
        }

    }//endof class
}//namespace
