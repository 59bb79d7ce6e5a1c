/*
 * ModbusBoard describes a Modbus RTU device as a list of messages kept in ConfigurationBuffer1.
 * Byte 0 holds the count, and 10-byte records start at offsets 1, 11, 21 and so on. Each record
 * holds the function code, the address minus one (2 bytes), the length (2 bytes), the map type,
 * and the byte-swap flag in bit 0. StoreData writes these records and GetModbusList reads them
 * back. CreateIOs rebuilds the board's channel lists from them. ShowDialog runs the editor and
 * checks the PLC's limits before calling AdjustIO.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using LorleLor.Serialization;
using RalroVio.Controls;

using AnalogPoint = RalroVio.Controls.Pin;
using DigitalPoint = RalroVio.Controls.Pin;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
    public class ModbusBoard : BoardBase
    {
        /// <summary>
        /// The constructors allocate 128 bytes. At 1 + 10·n bytes, that holds at most 12 records.
        /// </summary>
        [BinSerializable (720)]
        public byte[] ConfigurationBuffer1;
    
        public ModbusBoard()
        {
            Remote = true;
            SlotMask = 0x00;
            Name = "Modbus RTU";
            Remark = "Dispositivo Modbus RTU";
            Image = "IMG_MODBUS";
            ConfigurationBuffer1 = new byte[128];
        }
        
        public ModbusBoard (PLC plc) : base (plc)
        {
            Remote = true;
            SlotMask = 0x00;
            Name = "Modbus RTU";
            Remark = "Dispositivo Modbus RTU";
            Image = "IMG_MODBUS";
            ReadMessage = true;
            WriteMessage = true;
            ConfigurationBuffer1 = new byte[128];
        }
        
        /// <summary>
        /// The count comes from byte 0, so 0 gives an empty list. Bytes 7-9 of each record are not
        /// read.
        /// </summary>
        public List<MBMessage> GetModbusList()
        {
            List<MBMessage> msglist = new List<MBMessage>();
            byte count = ConfigurationBuffer1[0];
            int start = 1;
            for (int i=0; i<count; i++)
            {
                MBMessage message = new MBMessage()
                    {  fc = ConfigurationBuffer1[start],
                        address = 1+BitConverter.ToUInt16 (ConfigurationBuffer1, start+1),
                        len = BitConverter.ToUInt16 (ConfigurationBuffer1, start+3),
                        type = (MapType)ConfigurationBuffer1[start+5],
                        bswap = ((ConfigurationBuffer1[start+6] & 0x01) != 0),
                    };
                msglist.Add(message);
                start+=10;
            }
            return msglist;
        }
        
        /// <summary>
        /// All four lists are cleared first, so repeated calls rebuild the channels instead of
        /// adding more. Any type byte outside the four MapType values adds no channels.
        /// </summary>
        public void CreateIOs()
        {
            byte count = ConfigurationBuffer1[0];
            int start = 1;
            ADCs.Clear();
            DACs.Clear();
            DIs.Clear();
            DOs.Clear();
            for (int i=0; i<count; i++)
            {
                MapType type = (MapType)ConfigurationBuffer1[start+5];
                if (type == MapType.AI)
                {
                    ushort len = BitConverter.ToUInt16 (ConfigurationBuffer1, start+3);
                    // Analog records add one channel per register, so a length of 3 adds three
                    // ADCs.
                    for (int j=0; j<len; j++)
                        AddADC (ADCSetting.ADCChannelType.INPUT_ALL);
                }
                else if (type == MapType.AO)
                {
                    ushort len = BitConverter.ToUInt16 (ConfigurationBuffer1, start+3);
                    for (int j=0; j<len; j++)
                        AddDAC ();
                }
                else if (type == MapType.DI)
                {
                    ushort len = BitConverter.ToUInt16 (ConfigurationBuffer1, start+3);
                    // Digital records add 16 channels per register. Example: a length of 2 adds 32
                    // DIs.
                    for (int j=0; j<len*16; j++)
                        AddDI();
                }       
                else if (type == MapType.DO)
                {
                    ushort len = BitConverter.ToUInt16 (ConfigurationBuffer1, start+3);
                    for (int j=0; j<len*16; j++)
                        AddDO();
                }                                               
                start+=10;
            }
        }
        
        /// <summary>
        /// The count is worked out by rebuilding every list, so calling this also replaces the DAC,
        /// DI and DO lists.
        /// </summary>
        public int GetADCN()
        {       
            CreateIOs();
            return ADCs.Count;
        }
            
        /// <summary>
        /// The count is stored as a byte, so more than 255 messages wraps. Records past the new
        /// count are left as they were but are not read, because readers stop at the count.
        /// </summary>
        internal void StoreData (List<MBMessage> messages)
        {
            ConfigurationBuffer1[0] = (byte)messages.Count;
            int start = 1;
            byte[] tmpb = new byte[4];
            for (int i=0; i<messages.Count; i++)
            {
                ConfigurationBuffer1[start] = messages[i].fc;
                // Only the low two bytes are kept. Example on a little-endian machine: address
                // 40001 becomes 40000 and is stored as 40 9C.
                tmpb = BitConverter.GetBytes (messages[i].address-1);
                ConfigurationBuffer1[1+start] = tmpb[0];
                ConfigurationBuffer1[2+start] = tmpb[1];                    
                tmpb = BitConverter.GetBytes (messages[i].len);
                ConfigurationBuffer1[3+start] = tmpb[0];
                ConfigurationBuffer1[4+start] = tmpb[1];
                ConfigurationBuffer1[5+start] = (byte)messages[i].type;
                if (messages[i].bswap)
                    ConfigurationBuffer1[6+start] = 0x01;
                else ConfigurationBuffer1[6+start] = 0x00;
                start+=10;
            }
        }       
        
         /// <summary>
         /// The limit checks run only after the dialog returns OK. Each check adds the com board's
         /// Sub counts to the PLC's current totals.
         /// </summary>
         internal void ShowDialog(PLC plc, ML_COMBoard comboard)
        {
            UI.UIModbusBoard dlg = new UI.UIModbusBoard (this, plc, comboard);
            if (dlg.ShowDialog () == DialogResult.OK)
            {
                ML_COMBoard com_new = comboard;
                int incadc = com_new.GetSubADCn();
                int incdac = com_new.GetSubDACn();
                int incdi = com_new.GetSubDIn();
                int incdo = com_new.GetSubDOn();
                // Example: 30 existing AIs, 4 new ones and MaxAI 32 gives 34 > 32. The error is
                // shown and the method returns without calling AdjustIO.
                if (plc.Boards.ADCs.Count + incadc > plc.MaxAI)
                {
                    MessageBox.Show (string.Format (App.Resources.GetString ("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString ("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                if (plc.Boards.DACs.Count + incdac > plc.MaxAO)
                {
                    MessageBox.Show (string.Format (App.Resources.GetString ("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString ("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                if (plc.Boards.DIs.Count + incdi > plc.MaxDI)
                {
                    MessageBox.Show (string.Format (App.Resources.GetString ("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString ("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                if (plc.Boards.DOs.Count + incdo > plc.MaxDO)
                {
                    MessageBox.Show (string.Format (App.Resources.GetString ("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString ("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                // This is reached only when all four checks pass.
                com_new.AdjustIO (incadc, incdac, incdi, incdo);
            }
        }
        #region subclasses
        /// <summary>
        /// A new message defaults to function code 4, address 1, length 1, type AI and no byte
        /// swap.
        /// </summary>
        public class MBMessage
        {
            public byte fc;
            public int address;
            public int len;
            public MapType type;
            public bool bswap;

            public MBMessage()
            {
                fc = 0x04;
                address = 0x0001;
                len = 0x0001;
                bswap = false;
                type = MapType.AI;
            }
        }

        /// <summary>
        /// Each value is stored as the byte at offset 5 of a record and cast back when read.
        /// </summary>
        public enum MapType
        {
            AI = 0x00,
            DI = 0x01,
            AO = 0x02,
            DO = 0x03,
        }
        #endregion
    }
}
