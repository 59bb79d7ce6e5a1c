/*
 * MRA2O2 is the remote A2O2 board. It sets ADCAddress to ADCBoard.ADC_BUS_ADDRESS and marks itself
 * Remote. Its PLC constructor adds the same two 0-10V inputs and two outputs as the local board.
 * GetRS485Buffers builds a read record for 0xff6b00 and a write record for 0xffec00, each 14
 * bytes. Each record is passed to FillUpdateRMode or FillUpdateWMode, and the IOPointer is
 * advanced as in the local board. The classes after it are model variants of the local and remote
 * boards. Each variant sets its own name and remark. Its PLC constructor also sets both analog
 * channels' SensorID and CompatibleHardwareType.
 */
using System;
using RalroVio.Controls;

using AnalogPoint = RalroVio.Controls.Pin;
using DigitalPoint = RalroVio.Controls.Pin;

namespace PLCSketch
{
	[LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRA2O2 : A2O2
    {
        /// <summary>
        /// This constructor adds no channels. ADCs and DOs are filled only in the PLC constructor,
        /// which is why the variants touch ADCs[0] and ADCs[1] only in their PLC constructors.
        /// </summary>
        public MRA2O2() : base ()
        {
            ADCAddress = ADCBoard.ADC_BUS_ADDRESS;
            Name = "MR-A2O2";
            Remark = "2 Output Digitali 2 Input Analogici";
            Remote = true;
            Internal = false;
            Image = "IMG_PLC_A2O2";

            SlotMask = 0x60;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
        }


        /// <summary>
        /// The base constructor runs first, so the A2O2 defaults are set before the remote
        /// ADCAddress replaces the 0 set there.
        /// </summary>
        public MRA2O2(PLC plc) : base (plc)
        {
            ADCAddress = ADCBoard.ADC_BUS_ADDRESS;
            Name = "MR-A2O2";
            Remark = "2 Output Digitali 2 Input Analogici";
            Remote = true;
            Internal = false;
            SlotMask = 0x60;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;

            Image = "IMG_PLC_A2O2";

            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDO();
            AddDO();

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }

        /// <summary>
        /// The buffer has 56 bytes, but only bytes 0-27 are written here: the read record at index
        /// 0 and the write record at index 14.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buf = new byte[56];

            int index = 0;
            byte[] tmp_buf = new byte[4];

            //RMODE
            buf[index + 0] = 0x08;
            // The cast keeps only the low 8 bits of RemoteSlot.
            buf[(index + 1)]= (byte)RemoteSlot;
            buf[index + 2] = 0x65;
            // The fixed address fills three bytes. On a little-endian machine bytes 3-5 become 00
            // 6B FF.
            tmp_buf = BitConverter.GetBytes(0xff6b00);
            buf[index + 3] = tmp_buf[0];
            buf[index + 4] = tmp_buf[1];
            buf[index + 5] = tmp_buf[2];
            buf[index + 6] = 0x04;

            // The address is captured before the increment, so the record holds this board's first
            // address and the next board starts 4 units later.
            tmp_buf = BitConverter.GetBytes(address.AIAddress);
            address.AIAddress += 4;
            address.AICount += 2;
            buf[index + 7] = tmp_buf[0];
            buf[index + 8] = tmp_buf[1];
            buf[index + 9] = tmp_buf[2];
            buf[index + 10] = 0x00;
            buf[index + 11] = 0x00;
            buf[index + 12] = 0x00;
            buf[index + 13] = 0x00;

            // This call comes after all 14 bytes are set, and it receives the record's start index
            // so it works on this record only.
            FillUpdateRMode(ref buf, index);

            messages+=1;

            // Moving 14 places the write record right after the read record, at bytes 14-27.
            index += 14;

            //WMODE
            buf[index + 0] = 0x02;
            buf[index + 1]= (byte)RemoteSlot;
            buf[index + 2] = 0x67;
            tmp_buf = BitConverter.GetBytes(0xffec00);
            buf[index + 3] = tmp_buf[0];
            buf[index + 4] = tmp_buf[1];
            buf[index + 5] = tmp_buf[2];
            buf[index + 6] = 0x01;

            // DOAddress is captured here but only advanced at the end of the method, so the record
            // holds the value it had on entry.
            tmp_buf = BitConverter.GetBytes(address.DOAddress);
            buf[index + 7] = tmp_buf[0];
            buf[index + 8] = tmp_buf[1];
            buf[index + 9] = tmp_buf[2];
            buf[index + 10] = 0x00;
            buf[index + 11] = 0x00;
            buf[index + 12] = 0x00;
            buf[index + 13] = 0x00;

            FillUpdateWMode(ref buf, index);

            index += 14;

            // One address unit covers both outputs, while DOCount grows by two, the same as in the
            // local board.
            address.DOAddress += 1;
            address.DOCount += 2;

            messages+=1;

            return buf;
        }

    }

    #region STANDARD
    /// <summary>
    /// MLA2O2010V sets the same SensorID 0 and INPUT_010V that MLA2O2 already set, so only its name
    /// and remark differ.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLA2O2010V : MLA2O2
    {
        public MLA2O2010V()
        {
            Name = "ML-A202-010V";
            Remark = "2 Output Digitali 2 Input Analogici 0-10V";
        }
        public MLA2O2010V (PLC plc) : base(plc)
        {
            Name = "ML-A202-010V";
            Remark = "2 Output Digitali 2 Input Analogici 0-10V";

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }

    /// <summary>
    /// Both channels get SensorID 27 and INPUT_R55000. The remote R55K variant uses the same
    /// values.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLA2O2R55K : MLA2O2
    {
        public MLA2O2R55K()
        {
            Name = "ML-A202-R55K";
            Remark = "2 Output Digitali 2 Input Analogici 0-55kOhm";
        }
        public MLA2O2R55K (PLC plc) : base(plc)
        {
            Name = "ML-A202-R55K";
            Remark = "2 Output Digitali 2 Input Analogici 0-55kOhm";
            ((ADC)ADCs[0]).SensorID = 27;
            ((ADC)ADCs[1]).SensorID = 27;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000; 
        }
    }

    /// <summary>
    /// The local 0-1700 Ohm variant uses SensorID 24, while MRA2O2R1700 below uses 23 with the same
    /// INPUT_R1700 type.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLA2O2R1700 : MLA2O2
    {
        public MLA2O2R1700()
        {
            Name = "ML-A202-R1700";
            Remark = "2 Output Digitali 2 Input Analogici 0-1700 Ohm";
        }
        public MLA2O2R1700 (PLC plc) : base(plc)
        {
            Name = "ML-A202-R1700";
            Remark = "2 Output Digitali 2 Input Analogici 0-1700 Ohm";
            ((ADC)ADCs[0]).SensorID = 24;
            ((ADC)ADCs[1]).SensorID = 24;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;  
        }
    }

    /// <summary>
    /// Both channels get SensorID 22 and INPUT_R10000, matching MRA2O2R10000.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLA2O2R10K : MLA2O2
    {
        public MLA2O2R10K()
        {
            Name = "ML-A202-R10K";
            Remark = "2 Output Digitali 2 Input Analogici 0-10 kOhm";
        }
        public MLA2O2R10K (PLC plc) : base(plc)
        {
            Name = "ML-A202-R10K";
            Remark = "2 Output Digitali 2 Input Analogici 0-10 kOhm";
            ((ADC)ADCs[0]).SensorID = 22;
            ((ADC)ADCs[1]).SensorID = 22;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
        }
    }
    #endregion

    /// <summary>
    /// The remote variants follow the same pattern over MRA2O2. Their parameterless constructors
    /// change only the name and remark.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRA2O2010V : MRA2O2
    {
        public MRA2O2010V()
        {
            Name = "MR-A202-010V";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-10V";
        }
        public MRA2O2010V (PLC plc) : base(plc)
        {
            Name = "MR-A202-010V";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-10V";

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }

    /// <summary>
    /// This remote variant sets SensorID 23, unlike the local MLA2O2R1700, which sets 24.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRA2O2R1700 : MRA2O2
    {
        public MRA2O2R1700()
        {
            Name = "MR-A202-R1700";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-1700 Ohm";
        }
        public MRA2O2R1700 (PLC plc) : base(plc)
        {
            Name = "MR-A202-R1700";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-1700 Ohm";
            ((ADC)ADCs[0]).SensorID = 23;
            ((ADC)ADCs[1]).SensorID = 23;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;  
        }
    }

    /// <summary>
    /// Both channels get SensorID 27 and INPUT_R55000.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRA2O2R55K : MRA2O2
    {
        public MRA2O2R55K()
        {
            Name = "MR-A202-R55K";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-55kOhm";
        }
        public MRA2O2R55K (PLC plc) : base(plc)
        {
            Name = "MR-A202-R55K";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-55kOhm";
            ((ADC)ADCs[0]).SensorID = 27;
            ((ADC)ADCs[1]).SensorID = 27;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000; 
        }
    }

    /// <summary>
    /// Both channels get SensorID 22 and INPUT_R10000.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRA2O2R10000 : MRA2O2
    {
        public MRA2O2R10000()
        {
            Name = "MR-A202-R10000";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-10 kOhm";
        }
        public MRA2O2R10000 (PLC plc) : base(plc)
        {
            Name = "MR-A202-R10000";
            Remark = "Scheda Remota - 2 Output Digitali 2 Input Analogici 0-10 kOhm";
            ((ADC)ADCs[0]).SensorID = 22;
            ((ADC)ADCs[1]).SensorID = 22;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000; 
        }   
    }
}
