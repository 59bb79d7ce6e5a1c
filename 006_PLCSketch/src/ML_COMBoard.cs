using LorleLor;
using System;
using LorleLor.Serialization;
using LorleLor.Protocols;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class ML_COMBoard : BoardBase
    {
        /// <summary>
        /// Boards wired to this serial board; CompileBoards and the GetSub*n counters walk it.
        /// </summary>
        [BinSerializable(701)]
        public Boards Boards;

        /// <summary>
        /// Flag used to map COM status onto the last virtual AI channel.
        /// </summary>
        [BinSerializable(702)]
        public bool MapCOMStatusAI;
        [BinSerializable(703)]
        public bool ReservedBool2;
        [BinSerializable(704)]
        public bool ReservedBool3;

        [BinSerializable(705)]
        public bool ReservedInt1;
        [BinSerializable(706)]
        public bool ReservedInt2;
        [BinSerializable(707)]
        public bool ReservedInt3;

        [BinSerializable(708)]
        public string ReservedString10;
        [BinSerializable(709)]
        public string ReservedString11;
        [BinSerializable(710)]
        public string ReservedString12;

        [BinSerializable(720)]
        public byte[] ConfigurationBuffer1;
        [BinSerializable(721)]
        public byte[] ConfigurationBuffer2;

        /// <summary>
        /// Bit 3 of ConfigurationBuffer1[0]; bits 0..2 are set by CompileBoards.
        /// </summary>
        public bool SlaveMode
        {
            get { return (ConfigurationBuffer1[0] & 0x08) == 0x08; }
            set
            {
                if (value) ConfigurationBuffer1[0] |= 0x08;
                else ConfigurationBuffer1[0] &= 0xF7;
            }
        }
        
        /// <summary>
        /// //msec
        /// </summary>
        public UInt16 Timeout
        {
            get
            {
                return (UInt16)(ConfigurationBuffer1[6] + (ConfigurationBuffer1[7] << 8));
            }
            set
            {
                // Values under 15 are replaced by 100, not clamped to 15; stored little-endian in
                // bytes 6..7.
                if (value >= 15)
                {
                    byte[] data = BitConverter.GetBytes(value);
                    ConfigurationBuffer1[6] = data[0];
                    ConfigurationBuffer1[7] = data[1];
                }
                else
                {
                    ConfigurationBuffer1[6] = 100;
                    ConfigurationBuffer1[7] = 0;
                }
            }
        }
        /// <summary>
        /// //msec
        /// </summary>
        public UInt16 Delay
        {
            get
            {
                return (UInt16)(ConfigurationBuffer1[8] + (ConfigurationBuffer1[9] << 8));
            }
            set
            {
                // Values under 10 are clamped to 10; stored little-endian in bytes 8..9.
                if (value >= 10)
                {
                    byte[] data = BitConverter.GetBytes(value);
                    ConfigurationBuffer1[8] = data[0];
                    ConfigurationBuffer1[9] = data[1];
                }
                else
                {
                    ConfigurationBuffer1[8] = 10;
                    ConfigurationBuffer1[9] = 0;
                }
            }
        }


        public ML_COMBoard()
        {
            // Both 128-byte buffers must exist before SlaveMode, Timeout and Delay are set, since
            // those write into ConfigurationBuffer1.
            ConfigurationBuffer1 = new byte[128];
            ConfigurationBuffer2 = new byte[128];

            this.ReservedString10 = "";
            this.ReservedString11 = "";
            this.ReservedString12 = "";

            SlotMask            = (int)(SlotType.COM | SlotType.Internal);
            Name = "ML-COM";
            Remark = "Scheda di comunicazione Seriale";
            Image = "IMG_PLC_COM";

            ReadMessage = true;
            WriteMessage = true;

            SlaveMode = false;

            Timeout = 100;
            Delay = 15;
            Boards = new Boards();
        }

        public ML_COMBoard(PLC plc):base(plc)
        {
            ConfigurationBuffer1 = new byte[128];
            ConfigurationBuffer2 = new byte[128];

            this.ReservedString10 = "";
            this.ReservedString11 = "";
            this.ReservedString12 = "";

            SlotMask            =  (int)(SlotType.COM | SlotType.Internal);
            SlaveMode           = false;
            Timeout             = 100;
            Delay               = 15;

            Name        = "ML-COM";
            Remark      = "Scheda di comunicazione Seriale";
            Image       = "IMG_PLC_COM";
            ReadMessage = true;
            WriteMessage = true;
            Boards = new Boards();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // Built as a list because the message count depends on which channel kinds exist; each
            // message is 11 bytes and j is its offset.
            List<byte> buffers = new List<byte>();
            byte[] tmp = new byte[4];
            int j = 0;

            //Rx - Analog Inputs
            if (ADCs.Count > 0)
            {
                buffers.AddRange(new byte[11]);

                //Rx - Message
                buffers[j] = 5;//Type
                buffers[j + 1] = (byte)(0x0 | (Slot << 1));//Slot slave address

                //Rx - Len
                buffers[j + 2] = 1;
                // Setup message ahead of the AI read; byte 9 is set before FillUpdateRMode and
                // byte 6 is forced to 1 after it.
                buffers[j + 9] = 132;
                FillUpdateRMode(buffers, j);
                buffers[j + 6] = 1;

                messages++;
                j += 11;

                //TX - AI
                buffers.AddRange(new byte[11]);

                //Rx - Message
                buffers[j] = 8;//Type
                buffers[j + 1] = (byte)(0x1 | (Slot << 1));//Slot slave address

                //Rx - Len
                buffers[j + 2] = (byte)(ADCs.Count * 2);

                //Rx - Address
                tmp = BitConverter.GetBytes(address.AIAddress);
                buffers[j + 3] = tmp[0];
                buffers[j + 4] = tmp[1];
                buffers[j + 5] = tmp[2];
                address.AIAddress += ADCs.Count * 2;
                address.AICount += ADCs.Count;

                buffers[j + 6] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 7] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 8] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 9] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 10] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                FillUpdateRMode(buffers, j);
                buffers[j + 6] = 1;

                // With no DIs this AI read is the last read message, so bits 4 and 5 are also set
                // in byte 6.
                if (this.DIs.Count == 0)
                    buffers[j + 6] |= ((1 << 4) | (1 << 5));

                messages++;

                j += 11;
            }

            //Rx - Digital input
            if (DIs.Count > 0)
            {
                // The extra setup message is emitted only when an AI block precedes the DI read.
                if (ADCs.Count > 0)
                {
                    buffers.AddRange(new byte[11]);

                    //Rx - Message
                    buffers[j] = 5;//Type
                    buffers[j + 1] = (byte)(0x0 | (Slot << 1));//Slot

                    //Rx - Len
                    buffers[j + 2] = 1;
                    buffers[j + 9] = 135;
                    FillUpdateRMode(buffers, j);
                    buffers[j + 6] = 1;

                    messages++;
                    j += 11;
                }
                buffers.AddRange(new byte[11]);

                //Rx - Message
                buffers[j] = 8;//Type
                buffers[j + 1] = (byte)(0x1 | (Slot << 1));//Slot

                //Rx - Len
                buffers[j + 2] = (byte)((DIs.Count - 1) / 8 + 1);

                //Rx - Address
                tmp = BitConverter.GetBytes(address.DIAddress);
                buffers[j + 3] = tmp[0];
                buffers[j + 4] = tmp[1];
                buffers[j + 5] = tmp[2];
                address.DIAddress += ((DIs.Count - 1) / 8 + 1);
                address.DICount += DIs.Count;

                buffers[j + 6] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 7] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 8] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 9] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 10] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente

                FillUpdateRMode(buffers, j);
                buffers[j + 6] = 1;
                j += 11;

                messages++;
            }

            //DW - New Digital Outputs
            if (DOs.Count > 0)
            {
                buffers.AddRange(new byte[11]);

                //Tx - Message
                buffers[j] = 1;//Type
                buffers[j + 1] = (byte)(0x00 | (Slot << 1));//Slot

                //Tx - Len
                buffers[j + 2] = (byte)((DOs.Count - 1) / 8 + 1);

                //Tx - Address
                tmp = BitConverter.GetBytes(address.DOAddress);
                buffers[j + 3] = tmp[0];
                buffers[j + 4] = tmp[1];
                buffers[j + 5] = tmp[2];
                address.DOAddress += ((DOs.Count - 1) / 8 + 1);
                address.DOCount += DOs.Count;

                buffers[j + 6] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
                buffers[j + 7] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
                buffers[j + 8] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
                buffers[j + 9] = 0x06;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
                buffers[j + 10] = 0x00;

                FillUpdateWMode(buffers, j);
                j += 11;

                messages++;
            }

            //DW - Updt analog outputs
            if (DACs.Count > 0)
            {
                buffers.AddRange(new byte[11]);

                //Rx - Message
                buffers[j] = 1;//Type
                buffers[j + 1] = (byte)(0x0 | (Slot << 1));//Slot

                //Rx - Len
                buffers[j + 2] = (byte)(DACs.Count * 2);
                                //Rx - Address
                tmp = BitConverter.GetBytes(address.AOAddress);
                buffers[j + 3] = tmp[0];
                buffers[j + 4] = tmp[1];
                buffers[j + 5] = tmp[2];

                // Two bytes per output, so the AO address moves by twice the count.
                address.AOAddress += DACs.Count * 2;
                address.AOCount += DACs.Count;

                buffers[j + 6] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 7] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 8] = 0x00; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 9] = 0x05; //Configurazione nuova, 01 v2 nuova, 0 e null non leggono automaticamente
                buffers[j + 10] = 0;//Set single register

                FillUpdateWMode(buffers, j);
                j += 11;
                messages++;
            }

            // An empty array is returned when the board has no channels of any kind.
            return buffers.ToArray();
        }

        /// <summary>
        /// Copy the maps of the connected devices into the internal COM board one.
        /// </summary>
        /// <returns>False if the connection must be considered invalid.</returns>
        public bool CompileBoards()
        {
            // Runs over the channels of all connected boards; Modbus boards only advance the index
            // by their AI count, and indices past this board's ADCs are skipped.
            int adcIO = 0;
            foreach (Board board in Boards)
            {
                //Copy the compatible hardware onto this COM board
                if (board is ModbusBoard)
                {
                    adcIO += (board as ModbusBoard).GetADCN();
                }
                else
                {
                    foreach (ADC adc in board.ADCs)
                    {
                        if (adcIO <= this.ADCs.Count - 1)
                            (this.ADCs[adcIO] as ADC).CompatibleHardwareType
                                = adc.CompatibleHardwareType;
                        adcIO++;
                    }
                }
            }

            // Bits 0 and 1 are always set; bit 2 marks that the last AI is the COM status.
            this.ConfigurationBuffer1[0] |= 0x03;
            if (this.MapCOMStatusAI)
                this.ConfigurationBuffer1[0] |= 0x04;

            this.ConfigurationBuffer1[2] = (byte)(this.DOs.Count);
            this.ConfigurationBuffer1[3] = (byte)(this.DACs.Count);
            // Overwritten just below; the final value depends on MapCOMStatusAI.
            this.ConfigurationBuffer1[4] = (byte)(this.ADCs.Count);
            //If the virtual status AI is enabled we need to exclude it from the mapping (subtract 1)
            if (this.MapCOMStatusAI && this.ADCs.Count > 0)
            {
                // The status AI is excluded from the count, e.g. 5 AIs with the flag give 4.
                this.ConfigurationBuffer1[4] = (byte)(this.ADCs.Count - 1);
            }
            else
            {
                this.ConfigurationBuffer1[4] = (byte)(this.ADCs.Count);
            }
            this.ConfigurationBuffer1[5] = (byte)(this.DIs.Count);

            int j = 0;
            byte counter = 0;
            byte[] tmp = null;

            //Connected boards map
            foreach (Board board in Boards)
            {
                // Each entry is 5 bytes: flags/length, remote slot, function code, and a 16-bit
                // address little-endian.
                ConfigurationBuffer2[j + 1] = (byte)(board.RemoteSlot);

                if (board is ModbusBoard)
                {
                    foreach (ModbusBoard.MBMessage message in (board as ModbusBoard).GetModbusList())
                    {
                        // Low nibble holds length minus one, bits 4..5 the type, bit 6 byte swap
                        // and bit 7 marks the entry in use.
                        ConfigurationBuffer2[j] = (byte)((message.len - 1) & 0x0F);
                        ConfigurationBuffer2[j] |= (byte)(((byte)message.type & 0x0003) << 4);
                        ConfigurationBuffer2[j + 1] = (byte)board.RemoteSlot;
                        if (message.bswap)
                            ConfigurationBuffer2[j] |= 0x40;
                        ConfigurationBuffer2[j] |= 0x80;//checked

                        ConfigurationBuffer2[j + 2] = message.fc;
                        // The stored address is one less than the configured one, so address 1
                        // becomes 0.
                        tmp = BitConverter.GetBytes(message.address - 1);
                        ConfigurationBuffer2[j + 3] = tmp[0];
                        ConfigurationBuffer2[j + 4] = tmp[1];
                        counter++;
                        j += 5;
                    }
                }
                else
                {
                    //for PLC devices use all bytes to 0
                    ConfigurationBuffer2[j] = 0x00;
                    ConfigurationBuffer2[j + 2] = 0x00;
                    ConfigurationBuffer2[j + 3] = 0x00;
                    ConfigurationBuffer2[j + 4] = 0x00;
                    counter++;
                    j += 5;
                }
            }

            // More than seven entries are rejected, and the count and CRC are left unwritten;
            // counter is a byte, so a very long list could wrap past this check.
            if (counter > 7)
            {
                return false;
            }
            this.ConfigurationBuffer1[1] = counter;
            // CRC covers bytes 0..9 and is stored in bytes 10..11, so it must be computed after
            // every header byte is set.
            tmp = BitConverter.GetBytes(LorleLor.Protocols.Modbus.CRC16(this.ConfigurationBuffer1, 10));
            this.ConfigurationBuffer1[10] = tmp[0];
            this.ConfigurationBuffer1[11] = tmp[1];

            return true;
        }

        /// <summary>
        /// Used to adjust the IO sum done by the boards that can be directly connecte on the COM.
        /// </summary>
        internal void AdjustIO(int nadc, int ndac, int ndi, int ndo)
        {
            //ADC
            int target = nadc;
            // Channels are added or removed only at the end, so existing channel settings at lower
            // indices are kept.
            if (target > ADCs.Count)
            {
                for (int j = ADCs.Count; j < target; j++)
                    AddADC(ADCSetting.ADCChannelType.INPUT_ALL);
            }
            else if (target < ADCs.Count)
            {
                for (int j = ADCs.Count, k = 0; k < j - target; k++)
                    RemoveLastADC();
            }

            //DAC
            target = ndac;
            if (target > DACs.Count)
            {
                for (int j = DACs.Count; j < target; j++)
                    AddDAC();
            }
            else if (target < DACs.Count)
            {
                for (int j = DACs.Count, k = 0; k < j - target; k++)
                    RemoveLastDAC();
            }

            //DI
            target = ndi;
            if (target > DIs.Count)
            {
                for (int j = DIs.Count; j < target; j++)
                    AddDI();
            }
            else if (target < DIs.Count)
            {
                for (int j = DIs.Count, k = 0; k < j - target; k++)
                    RemoveLastDI();
            }

            //DO
            target = ndo;
            if (target > DOs.Count)
            {
                for (int j = DOs.Count; j < target; j++)
                    AddDO();
            }
            else if (target < DOs.Count)
            {
                for (int j = DOs.Count, k = 0; k < j - target; k++)
                    RemoveLastDO();
            }
            // Renaming runs once after all four channel kinds are adjusted.
            PLC.Boards.AdjustName();
        }

        /// <summary>
        /// Return the total number of AI which are managed ONLY by the connected devices.
        /// </summary>
        internal int GetSubADCn()
        {
            int n = 0;
            foreach (Board board in Boards)
            {
                n += board.ADCs.Count;
            }

            // The COM status channel counts as one extra AI on top of the connected boards.
            if (MapCOMStatusAI == true)
                n++;

            return n;
        }
        /// <summary>
        /// Return the total number of DAC which are managed ONLY by the connected devices.
        /// </summary>
        internal int GetSubDACn()
        {
            int n = 0;
            foreach (Board board in Boards)
            {
                n += board.DACs.Count;
            }
            return n;
        }
        /// <summary>
        /// Return the total number of DI which are managed ONLY by the connected devices.
        /// </summary>
        internal int GetSubDIn()
        {
            int n = 0;
            foreach (Board board in Boards)
            {
                n += board.DIs.Count;
            }
            return n;
        }
        /// <summary>
        /// Return the total number of DO which are managed ONLY by the connected devices.
        /// </summary>
        internal int GetSubDOn()
        {
            int n = 0;
            foreach (Board board in Boards)
            {
                n += board.DOs.Count;
            }
            return n;
        }

        internal override void ShowDialog()
        {
            UI.UICOMBoardProperties ui = new PLCSketch.UI.UICOMBoardProperties(PLC, this);
            ui.ShowDialog();
        }

        internal int GetBoardsCurrent()
        {
            int n = 0;
            foreach (Board board in Boards)
            {
                // Only remote boards add their bus current to this board's total.
                if(board.Remote == true)
                    n += board.BusCurrentmA;
            }
            return n;
        }
    }//endof class
}//namespace
