/*
 * Describes a mixed board with two analog inputs, two analog outputs, two digital inputs and two
 * digital outputs. Its constructor resizes the analog buffers to fit those channels and sets the
 * filters. GetDDCXI2CBuffers packs one DO message descriptor and one AO message descriptor into a
 * 256-byte array. It takes their target addresses from the shared IOPointerWce.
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
    public class SmartBoardIOMIX22 : SmartBoard
    {
        /// <summary>
        /// Used when no PLC is given. The AI buffer here is 130 bytes, while the PLC-bound
        /// constructor computes 122.
        /// </summary>
        public SmartBoardIOMIX22()
        {
            AIBuffer = new byte[130];
            Image = "IMG_PLC_IO22";
            BoardID = 3;
        }
        public SmartBoardIOMIX22(PLC plc, bool slaveboard) : base(plc,slaveboard)
        {
            Name = "ML-IO22MIX";
            Remark = "2+2 I/O Digitali 2+2 I/O Analogici";
            Remote = false;
            Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 3;
            Image = "IMG_PLC_IO22";
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDAC();
            AddDAC();

            AddDI();
            AddDI();
            AddDO();
            AddDO();
            (ADCs[0] as ADC).SensorID = 0;
            (ADCs[1] as ADC).SensorID = 0;
            (ADCs[0] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            (ADCs[1] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            // With two analog inputs this gives 4 + 2 + 112 + 2 + 2 = 122 bytes. The final two
            // bytes take the CRC that CalcCRCs writes.
            AIBuffer = new byte[4 + ADCs.Count + (2 * 8 * 7) + ADCs.Count + 2];
            // Setting this to null makes CorrectionEnabled read false until its setter creates an
            // 11-byte buffer for the two inputs.
            AIFarmBuffer = null;
            int i = 9;
            // 9 + 1 + 6 + 2 = 18 bytes. The new zeroed array replaces the one whose byte 0 the
            // base constructor seeded, so CorrectionAOEnabled and AOWDTEnabled start off.
            AOFarmBuffer = new byte[i + 1 + (2 * 3) + 2];
            FsI2C_Filter = 0x00;
            AllFsGeneralFilter = 176;
            // Stored as 0xC9, 0x01 in ConfigDeviceBuffer bytes 4 and 5 by FillBuffersSpecialized.
            AllFsDataBufOK_Filter = 0x01C9;
            FillBuffersSpecialized();
        }
        /// <summary>
        /// The two message descriptors are built one after the other in the same array, the DO
        /// message first and the AO message second, and messages is counted once for each.
        /// </summary>
        public override byte[] GetDDCXI2CBuffers(ref int messages,ref IOPointerWce address)
        {
            int i = 0;
            byte[] ret = new byte[256];
            byte[] len = new byte[4];

            ret[i] = 0x00;
            ret[0] |= 2;
            ret[1 + i] = 0x00;
            ret[2 + i] = 0x00;
            ret[3 + i] = 0x00;
            ret[6 + i] = (byte)(this.Slot);
            ret[7 + i] = 42;
            ret[8 + i] = 00;
            len = BitConverter.GetBytes(address.DOAddress);
            ret[9 + i] = len[0]; ;
            ret[10 + i] = len[1]; ;
            ret[11 + i] = len[2];
            ret[12 + i] = len[3];
            ret[13 + i] = 0x01;
            // This board has two outputs, so 2 is passed to ReadAndUpdateDOBitCount, where the
            // four-output board passes 4.
            ret[14 + i] = 0x02;
            ret[15 + i] = (address.ReadAndUpdateDOBitCount(ret[14]));
            FillPriorityMode(ref ret, i);
            messages++;
            // The second descriptor starts at offset 16. Its FillPriorityMode call therefore
            // writes bytes 20 and 21 and bit 0 of byte 17.
            i += 16;

            ret[i] = 0x00;
            ret[i] |= 0;
            ret[1 + i] = 0x00;
            ret[2 + i] = 0x00;
            ret[3 + i] = 0x00;
            ret[6 + i] = (byte)(this.Slot);
            ret[7 + i] = 42;
            ret[8 + i] = 00;
            len = BitConverter.GetBytes(address.AOAddress);
            ret[9 + i] = len[0];
            ret[10 + i] = len[1];
            ret[11 + i] = len[2];
            ret[12 + i] = len[3];
            // In the AO descriptor, bytes 13 to 15 hold 0x08, 0x00, 0x00. ReadAndUpdateDOBitCount
            // is not called, so only the DO descriptor goes through it.
            ret[13 + i] = 0x08;
            ret[14 + i] = 0x00; ;
            ret[15 + i] = 0x00; ;
            FillPriorityMode(ref ret, i);
            messages++;
            return ret;
        }
    }
}
