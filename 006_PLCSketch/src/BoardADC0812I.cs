/*
 * Describes a family of PLC expansion board models and produces the configuration bytes that place
 * their channels in the PLC's I/O map. The constructors that take a PLC build the channel lists
 * through the base helpers AddADC, AddDAC, AddDI and AddDO, and set the name, image and sensor
 * settings. The parameterless constructors set only descriptive fields and add no channels.
 * GetI2CBuffers and GetRS485Buffers emit fixed 10-byte blocks and advance an IOPointer and a
 * message counter passed by ref, so a board's addresses depend on the boards handled before it.
 * The EMC boards also keep a 33-byte configuration image whose last byte is a Modbus checksum,
 * plus a time stamp buffer and a soft reset over App.Channel.
 */
using LorleLor.Serialization;

namespace PLCSketch {
    /// <summary>
    /// Adds no state of its own and only forwards to Board, so the Internal flag stays as Board
    /// sets it unless a subclass assigns it, as BoardADC0812I and BoardDAC0808I do.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class InternalBoard : Board {

        public InternalBoard() { }

        public InternalBoard(PLC plc) : base(plc) { }
    }

    /// <summary>
    /// Both constructors clear Internal after Board's constructor has run, so subclasses start with
    /// Internal false unless they assign it again.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ExternalBoard : Board {

        public ExternalBoard() {
            Internal = false;
        }

        public ExternalBoard(PLC plc)
            : base(plc) {
            Internal = false;
        }
    }

    /// <summary>
    /// ConfigurationBuffer is not allocated here and stays null until a subclass such as
    /// EMCADCBoard creates it, so CalcChecksum and EnableCorrect need such a subclass.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class EMCExternalBoard : Board {
        [BinSerializable(100)]
        public byte[] ConfigurationBuffer;

        /// <summary>
        /// Both constructors allocate 16 bytes, and SetDateTime fills only bytes 0 to 4.
        /// </summary>
        [BinSerializable(101)]
        public byte[] InfoBuffer;

        /// <summary>
        /// Unlike the two buffers, this field carries no BinSerializable tag, and each constructor
        /// sets it to 240.
        /// </summary>
        public uint InfoAddress;

        public EMCExternalBoard() {
            InfoAddress = 240;
            Internal = false;
            InfoBuffer = new byte[16];
        }

        public EMCExternalBoard(PLC plc) : base(plc) {
            InfoAddress = 240;
            Internal = false;
            InfoBuffer = new byte[16];
        }

        /// <summary>
        /// Reads the local clock once, so all five fields come from the same instant. Every value
        /// fits in a byte (minute at most 59, day at most 31, two-digit year at most 99), so the
        /// casts never truncate.
        /// </summary>
        public void SetDateTime() {
            var dt = System.DateTime.Now;
            // Local time
            InfoBuffer[0] = (byte)dt.Minute;
            InfoBuffer[1] = (byte)dt.Hour;
            InfoBuffer[2] = (byte)dt.Day;
            InfoBuffer[3] = (byte)dt.Month;
            // Modulo 100 keeps only the last two digits of the year; a year ending in 05 is stored
            // as 5.
            InfoBuffer[4] = (byte)(dt.Year % 100);
        }


    }

    /// <summary>
    /// The PLC constructor adds eight 0-10 V analog inputs, while the parameterless constructor
    /// only sets Internal and leaves the channel list empty.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardADC0812I : InternalBoard {
        public BoardADC0812I() {
            this.Internal = true;
        }

        public BoardADC0812I(PLC plc) : base(plc) {
            Name = "ADC-0812-I";
            Internal = true;
            Remote = false;
            // Each AddADC appends one channel, so channel indexes follow call order and these
            // eight calls give channels 0 to 7.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardDAC0808I : InternalBoard {
        /// <summary>
        /// Only the PLC constructor sets this to true; the parameterless constructor leaves the
        /// default false.
        /// </summary>
        [BinSerializable(200)]
        public bool Fast;

        public BoardDAC0808I() {
        }

        public BoardDAC0808I(PLC plc) : base(plc) {
            Name = "DAC-0808-I";
            Fast = true;
            Internal = true;
            Remote = false;
            // Eight outputs are appended in call order, giving DAC channels 0 to 7.
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardEXIO44 : ExternalBoard {

        public BoardEXIO44() {
            Name = "EX-IO44";
            Remark = "Digital I/O - 4 IN 4 OUT";
        }

        public BoardEXIO44(PLC plc) : base(plc) {
            Name = "EX-IO44";
            Remark = "Digital I/O - 4 IN 4 OUT";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO44";
            // Inputs are added before outputs, and the four of each match the 4-channel blocks
            // that GetI2CBuffers reports.
            AddDI();
            AddDI();
            AddDI();
            AddDI();

            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        /// <summary>
        /// Writes two 10-byte blocks into one 20-byte array, input block first and output block
        /// second. Each block reads and then advances its own part of the shared IOPointer, so the
        /// next board continues after this board's range. The messages count grows by one per
        /// block.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address) {
            var config = new byte[20];
            var bytes = new byte[4];

            config[0] = 0x20; // Discrete operation
            // Shift binds tighter than OR, so the slot moves up one bit and the low bit is 1 for
            // an input block. For example, Slot 3 gives (3 << 1) | 1 = 7; slots of 128 or more
            // lose their top bit in the byte cast.
            config[1] = (byte)(1 | Slot << 1);
            config[2] = 0x02; // 4 channels
            // BitConverter returns the bytes in host order, which is low byte first on
            // little-endian machines, and only the low three are copied, so the address must fit
            // in 24 bits.
            bytes = System.BitConverter.GetBytes(address.DIAddress);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            // The DI pointer moves by one while DICount rises by four, so the next board's DI
            // block starts one address later even though four inputs were counted.
            address.DIAddress++;
            address.DICount += 4;
            // I2C blocks leave bytes 6 to 9 zero, while the RS485 blocks below fill them with a
            // length and a target address.
            config[6] = 0;
            config[7] = 0;
            config[8] = 0;
            config[9] = 0;

            config[10] = 0x20; // Discrete operation
            // The low bit is 0 here, which marks the output block; Slot 3 gives 6.
            config[11] = (byte)(0 | Slot << 1);
            config[12] = 0x02; // 4 channels
            bytes = System.BitConverter.GetBytes(address.DOAddress);
            config[13] = bytes[0];
            config[14] = bytes[1];
            config[15] = bytes[2];
            address.DOAddress++;
            address.DOCount += 4;
            config[16] = 0;
            config[17] = 0;
            config[18] = 0;
            config[19] = 0;

            // Two blocks were written, so the counter rises by 2 and stays in step with the
            // 20-byte array.
            messages += 2;

            return config;
        }

    }


    /// <summary>
    /// The base parameterless constructor runs first and sets "EX-IO44", which this one then
    /// replaces. The PLC constructor keeps the base name and only sets Image again.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXIO44_00x : BoardEXIO44 {
        public BoardEXIO44_00x() {
            Name = "EX-IO44-00x";
            Image = "IMG_PLC_IO44";
        }

        public BoardEXIO44_00x(PLC plc) : base(plc) {
            Image = "IMG_PLC_IO44";
        }
    }

    /// <summary>
    /// The PLC constructor adds four 0-10 V inputs, and the variants below change the sensor
    /// settings of these same four channels.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXADC4 : ExternalBoard {

        public BoardEXADC4() {

        }

        public BoardEXADC4(PLC plc) : base(plc) {
            Name = "EX-ADC4-00x";
            Remark = "Analog Inputs - 4 channel 12 bit 0-10V";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_ADC4";
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
        }

        /// <summary>
        /// Emits one block for all four analog inputs, so messages rises by one.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x20; // Discrete operation
            config[1] = (byte)(1 | Slot << 1);
            config[2] = 0x09; // 4 channels 12 bit A/D input
            // The address is copied before the pointer advances, so the block carries the start of
            // this board's range. For example, AIAddress 16 writes 0x10, 0, 0 and leaves the
            // pointer at 24 with AICount four higher.
            bytes = System.BitConverter.GetBytes(address.AIAddress);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            address.AIAddress += 8;
            address.AICount += 4;
            config[6] = 0;
            config[7] = 0;
            config[8] = 0;
            config[9] = 0;

            messages += 1;

            return config;
        }

    }

    /// <summary>
    /// Differs from BoardEXADC4 only in its descriptive strings.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXADC4_001 : BoardEXADC4 {
        public BoardEXADC4_001() {
            Name = "EX-ADC4-00x";
            Remark = "Analog Inputs - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }

        public BoardEXADC4_001(PLC plc) : base(plc) {
            Name = "EX-ADC4-00x";
            Remark = "Analog Inputs - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardEXADC4_010 : BoardEXADC4 {
        public BoardEXADC4_010() {
            Name = "EX-ADC4-010";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1600 Ohm";
            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// Base(plc) has already added four ADC channels, so indexes 0 to 3 exist here. The
        /// parameterless constructor does not touch ADCs, whose list may be empty.
        /// </summary>
        public BoardEXADC4_010(PLC plc) : base(plc) {
            Name = "EX-ADC4-010";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1600 Ohm";
            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 20;
            ((ADC)ADCs[1]).SensorID = 20;
            ((ADC)ADCs[2]).SensorID = 20;
            ((ADC)ADCs[3]).SensorID = 20;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1600;

        }

    }

    [FileVersion("CFG_V01")]
    public class BoardEXADC4_011 : BoardEXADC4 {
        public BoardEXADC4_011() {
            Name = "EX-ADC4-011";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// Same pattern as BoardEXADC4_010, with sensor 23 and the R1700 input type on all four
        /// channels.
        /// </summary>
        public BoardEXADC4_011(PLC plc) : base(plc) {
            Name = "EX-ADC4-011";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 23;
            ((ADC)ADCs[1]).SensorID = 23;
            ((ADC)ADCs[2]).SensorID = 23;
            ((ADC)ADCs[3]).SensorID = 23;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;

        }

    }

    [FileVersion("CFG_V01")]
    public class BoardEXADC4_021 : BoardEXADC4 {
        public BoardEXADC4_021() {
            Name = "EX-ADC4-021";
            Remark = "Analog Inputs - 4 channels 12 bit 4-20mA";
            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// Sets sensor 60 and the 4-20 mA input type on all four channels added by the base
        /// constructor.
        /// </summary>
        public BoardEXADC4_021(PLC plc) : base(plc) {
            Name = "EX-ADC4-021";
            Remark = "Analog Inputs - 4 channels 12 bit 4-20mA";
            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 60;
            ((ADC)ADCs[1]).SensorID = 60;
            ((ADC)ADCs[2]).SensorID = 60;
            ((ADC)ADCs[3]).SensorID = 60;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
        }

    }

    /// <summary>
    /// Both constructors set Remote to true after the base constructor, so this model also provides
    /// an RS485 block layout.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXADC4_901 : BoardEXADC4 {
        public BoardEXADC4_901() {
            Remote = true;
            Name = "EX-ADC4-90x";
            Remark = "Analog Inputs Modbus - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }

        public BoardEXADC4_901(PLC plc) : base(plc) {
            Remote = true;
            Name = "EX-ADC4-90x";
            Remark = "Analog Inputs Modbus - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// Builds one 10-byte block. Byte 1 is the remote slot, byte 2 is decimal 101, bytes 3 to 5
        /// hold a fixed constant, byte 6 is 8, and bytes 7 to 9 hold this board's analog input
        /// start.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x18; // Discrete operation
            // The remote slot is stored as is, with no shift and no direction bit as in the I2C
            // blocks; values above 255 are truncated.
            config[1] = (byte)RemoteSlot;
            config[2] = 101;
            // 520 is 0x0208, so on a little-endian host bytes 3 to 5 become 0x08, 0x02, 0x00.
            bytes = System.BitConverter.GetBytes(520);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            config[6] = 8;
            // Like the I2C blocks, it takes the address before advancing AIAddress by 8 and
            // AICount by 4.
            bytes = System.BitConverter.GetBytes(address.AIAddress);
            address.AIAddress += 8;
            address.AICount += 4;
            config[7] = bytes[0];
            config[8] = bytes[1];
            config[9] = bytes[2];


            messages += 1;

            return config;
        }
    }

    /// <summary>
    /// Uses sensor 23 and the R1700 input type on all four channels, with the same RS485 block as
    /// BoardEXADC4_901.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXADC4_911 : BoardEXADC4 {
        public BoardEXADC4_911() {
            Remote = true;
            Name = "EX-ADC4-911";
            Remark = "Analog Inputs Modbus - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
        }

        public BoardEXADC4_911(PLC plc) : base(plc) {
            Remote = true;
            Name = "EX-ADC4-911";
            Remark = "Analog Inputs Modbus - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 23;
            ((ADC)ADCs[1]).SensorID = 23;
            ((ADC)ADCs[2]).SensorID = 23;
            ((ADC)ADCs[3]).SensorID = 23;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;

        }

        /// <summary>
        /// The layout matches BoardEXADC4_901 byte for byte, so a change to one needs the same
        /// change in the other.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x18; // Discrete operation
            config[1] = (byte)RemoteSlot;
            config[2] = 101;
            bytes = System.BitConverter.GetBytes(520);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            config[6] = 8;
            bytes = System.BitConverter.GetBytes(address.AIAddress);
            address.AIAddress += 8;
            address.AICount += 4;
            config[7] = bytes[0];
            config[8] = bytes[1];
            config[9] = bytes[2];


            messages += 1;

            return config;
        }
    }


    [FileVersion("CFG_V01")]
    public class EMCADCBoard : EMCExternalBoard {
        /// <summary>
        /// These four addresses carry no BinSerializable tag, unlike ConfigurationBuffer, and each
        /// constructor sets them.
        /// </summary>
        public uint CFGAddress;
        public uint TableAddress;
        public uint ADCAddress;
        public uint DiagnosticAddress;

        public EMCADCBoard() {
            CFGAddress = 0;
            ADCAddress = 48;
            TableAddress = 33; // 0x21
            DiagnosticAddress = 304;
            // This is 32 data bytes plus a checksum at index 32. CalcChecksum and GetTuneBuffer
            // write index 32 directly, so the length must stay 33.
            ConfigurationBuffer = new byte[33];
            Internal = false;
        }

        public EMCADCBoard(PLC plc) : base(plc) {
            CFGAddress = 0;
            ADCAddress = 48;
            TableAddress = 33; // 0x21
            ConfigurationBuffer = new byte[33];
            Internal = false;
        }

        /// <summary>
        /// Computes the Modbus checksum over the first Length - 1 = 32 bytes and stores the first
        /// byte of its BitConverter form (the low byte on little-endian) in the last slot. Call it
        /// after any change to bytes 0 to 31, or the stored checksum goes stale.
        /// </summary>
        public void CalcChecksum() {
            ConfigurationBuffer[32] = System.BitConverter.GetBytes(LorleLor.Protocols.Modbus.Checksum(ConfigurationBuffer, ConfigurationBuffer.Length - 1))[0];
        }

        /// <summary>
        /// Create a buffer to regulate the output
        /// PLC's ADC channels must be disabled
        /// </summary>
        /// <returns>Buffer</returns>
        public byte[] GetTuneBuffer() {
            // Works on a copy, so ConfigurationBuffer and its correction bit are left unchanged.
            var buffer = new byte[ConfigurationBuffer.Length];
            System.Array.Copy(ConfigurationBuffer, buffer, ConfigurationBuffer.Length);

            // Deactivate correction
            buffer[0] &= 0xF7;
            

            // The checksum is recomputed over the copy after its bit change, so a first byte of
            // 0x2E becomes 0x26 and gets a matching checksum.
            buffer[32] = System.BitConverter.GetBytes(LorleLor.Protocols.Modbus.Checksum(buffer, buffer.Length - 1))[0];

            return buffer;
        }

        /// <summary>
        /// This property is write-only and toggles bit 3 (0x08) of byte 0. 0xF7 is its complement,
        /// so no other bit changes: 0x26 becomes 0x2E when set and stays 0x26 when cleared. The
        /// checksum is recomputed either way.
        /// </summary>
        public bool EnableCorrect {
            set {
                if (value)
                {
                    ConfigurationBuffer[0] |= 0x08;
                }
                else
                {
                    ConfigurationBuffer[0] &= 0xF7;
                }

                CalcChecksum();
            }
        }



        /// <summary>
        /// Send a soft reset
        /// </summary>
        /// <returns>Success</returns>
        public bool ResetBoard() {
            var values = new byte[1];
            values[0] = 0xA5;

            // Writes the single byte 0xA5 to board address 0x0136 in this board's slot. A failed
            // write or read returns false.
            if (App.Channel.WriteBoardRam((byte)Slot, 0x0136, values)) {
                // Blocks the calling thread for 1.5 seconds before the read-back.
                System.Threading.Thread.Sleep(1500);
                if (App.Channel.ReadBoardMemory((byte)Slot, 0x0136, 1, ref values)) {
                    // The read-back byte replaces values[0], and only a zero counts as success;
                    // 0xA5 or any other value returns false.
                    if (values[0]==0x00U) {
                        return true;
                    }
                }
            }
            return false;
        }

    }

    [FileVersion("CFG_V01")]
    public class BoardEMCADC4 : EMCADCBoard {

        public BoardEMCADC4() {

        }

        public BoardEMCADC4(PLC plc) : base(plc) {
            // Zeroes all 33 bytes so bytes 6 to 31 enter the checksum as zero, then sets bytes 0
            // to 5 and computes the checksum after the last edit. Byte 0 is 0x26, whose bit 3 is
            // clear, so correction starts off.
            System.Array.Clear(ConfigurationBuffer, 0, ConfigurationBuffer.Length);
            ConfigurationBuffer[0] = 0x26;
            ConfigurationBuffer[1] = 0x25;
            ConfigurationBuffer[2] = 0x1F;
            ConfigurationBuffer[3] = 0x00;
            ConfigurationBuffer[4] = 0x09;
            ConfigurationBuffer[5] = 0x09;
            CalcChecksum();

            Name = "EMC-ADC4-00x";
            Remark = "Analog Inputs - 4 channel 12 bit 0-10V";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_ADC4";
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
        }


        /// <summary>
        /// Same block layout and pointer steps as BoardEXADC4.GetI2CBuffers: one block, AIAddress
        /// plus 8, AICount plus 4.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x20; // Discrete operation
            config[1] = (byte)(1 | Slot << 1);
            config[2] = 0x09; // 4 channels 12 bit A/D input
            bytes = System.BitConverter.GetBytes(address.AIAddress);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            address.AIAddress += 8;
            address.AICount += 4;
            config[6] = 0;
            config[7] = 0;
            config[8] = 0;
            config[9] = 0;

            messages += 1;

            return config;

        }

    }

    /// <summary>
    /// The two constructors assign different Name strings, so the name shown depends on which
    /// constructor created the object.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEMCADC4_001 : BoardEMCADC4 {
        public BoardEMCADC4_001() {
            Name = "EMC-ADC-010V";
            Remark = "Analog Inputs - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }

        public BoardEMCADC4_001(PLC plc) : base(plc) {
            Name = "ML-ADC-010V";
            Remark = "Analog Inputs - 4 channels 12 bit 0-10V";
            Image = "IMG_PLC_ADC4";
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardEMCADC4_011 : BoardEMCADC4 {
        public BoardEMCADC4_011() {
            Name = "EMC-ADC-R1700";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// Sets sensor 23 and the R1700 type on the four channels from BoardEMCADC4, and names the
        /// board differently from the parameterless constructor.
        /// </summary>
        public BoardEMCADC4_011(PLC plc) : base(plc) {
            Name = "ML-ADC-R1700";
            Remark = "Analog Inputs - 4 channels 12 bit 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 23;
            ((ADC)ADCs[1]).SensorID = 23;
            ((ADC)ADCs[2]).SensorID = 23;
            ((ADC)ADCs[3]).SensorID = 23;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardEXDAC4 : ExternalBoard {

        public BoardEXDAC4() {

        }

        /// <summary>
        /// Four 0-10 V analog outputs, which GetI2CBuffers reports as one block.
        /// </summary>
        public BoardEXDAC4(PLC plc) : base(plc) {
            Name = "EX-DAC4-00x";
            Remark = "Analog Outputs - 4 channels 8 bit 0-10V";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_DAC4";
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }


        /// <summary>
        /// Byte 1 has low bit 0, as for other output blocks, so Slot 2 gives 4. AOAddress advances
        /// by 8 and AOCount by 4.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x20; // Discrete operation
            config[1] = (byte)(0 | Slot << 1);
            config[2] = 0x09; // 4 channels D/A output
            bytes = System.BitConverter.GetBytes(address.AOAddress);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            address.AOAddress += 8;
            address.AOCount += 4;
            config[6] = 0;
            config[7] = 0;
            config[8] = 0;
            config[9] = 0;

            messages += 1;

            return config;
        }

    }

    /// <summary>
    /// Differs from BoardEXDAC4 only in its descriptive strings.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class BoardEXDAC4_001 : BoardEXDAC4 {
        public BoardEXDAC4_001() {
            Name = "EX-DAC4-001";
            Remark = "Analog Outputs - 4 channels 8 bit 0-10V";
            Image = "IMG_PLC_DAC4";
        }

        public BoardEXDAC4_001(PLC plc) : base(plc) {
            Name = "EX-DAC4-001";
            Remark = "Analog Outputs - 4 channels 8 bit 0-10V";
            Image = "IMG_PLC_DAC4";
        }

    }

    [FileVersion("CFG_V01")]
    public class BoardEXDAC4_901 : BoardEXDAC4 {
        public BoardEXDAC4_901() {
            Remote = true;
            Name = "EX-DAC4-901";
            Remark = "Analog Output Modbus - 4 channels 8 bit 0-10V";
            Image = "IMG_PLC_DAC4";
        }

        public BoardEXDAC4_901(PLC plc) : base(plc) {
            Remote = true;
            Name = "EX-DAC4-901";
            Remark = "Analog Output Modbus - 4 channels 8 bit 0-10V";
            Image = "IMG_PLC_DAC4";
        }

        /// <summary>
        /// One RS485 block with first byte 0x02. The constant 544 is 0x0220, giving 0x20, 0x02,
        /// 0x00 on little-endian, followed by length 8 and the AO start address.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address) {
            var config = new byte[10];
            var bytes = new byte[4];

            config[0] = 0x02; // Analog Mode Discrete R/W
            config[1] = (byte)RemoteSlot;
            config[2] = 0x67; // Address 103
            bytes = System.BitConverter.GetBytes(544);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            config[6] = 8;
            bytes = System.BitConverter.GetBytes(address.AOAddress);
            address.AOAddress += 8;
            address.AOCount += 4;
            config[7] = bytes[0];
            config[8] = bytes[1];
            config[9] = bytes[2];


            messages += 1;

            return config;
        }

    }

    [FileVersion("CFG_V01")]
    public class BoardEXAA44 : ExternalBoard {
        public BoardEXAA44() {

        }

        /// <summary>
        /// Adds four analog inputs, then four outputs, each set indexed from 0 in call order; the
        /// Remark is left empty.
        /// </summary>
        public BoardEXAA44(PLC plc) : base(plc) {
            Name = "EX-AA44-00x";
            Remark = "";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO01";
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }
    }

    [FileVersion("CFG_V01")]
    public class BoardEXAA44_901 : BoardEXAA44 {
        public BoardEXAA44_901() {
            Remote = true;
            Name = "EX-AA44-901";
            Remark = "Analog I/O Modbus - 4 AI 12 bit 0-10V 4 AO 8 bit 0-10V";
            Image = "IMG_PLC_IO01";
        }

        public BoardEXAA44_901(PLC plc) : base(plc) {
            Remote = true;
            Name = "EX-AA44-901";
            Remark = "Analog I/O Modbus - 4 AI 12 bit 0-10V 4 AO 8 bit 0-10V";
            Image = "IMG_PLC_IO01";
        }

        /// <summary>
        /// Writes two blocks into 20 bytes: the input block with first byte 0x00 and constant 520,
        /// then the output block with 0x02 and 544. AI and AO pointers advance independently, and
        /// messages rises by two.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address) {
            var config = new byte[20];
            var bytes = new byte[4];

            config[0] = 0x00; // Analog Mode Discrete R/W
            config[1] = (byte)RemoteSlot;
            config[2] = 0x65; // Address 101
            bytes = System.BitConverter.GetBytes(520);
            config[3] = bytes[0];
            config[4] = bytes[1];
            config[5] = bytes[2];
            config[6] = 8;
            bytes = System.BitConverter.GetBytes(address.AIAddress);
            address.AIAddress += 8;
            address.AICount += 4;
            config[7] = bytes[0];
            config[8] = bytes[1];
            config[9] = bytes[2];

            messages += 1; //1

            config[10] = 0x02; // Analog Mode Discrete R/W
            config[11] = (byte)RemoteSlot;
            config[12] = 0x67; // Address 103
            bytes = System.BitConverter.GetBytes(544);
            config[13] = bytes[0];
            config[14] = bytes[1];
            config[15] = bytes[2];
            config[16] = 8;
            bytes = System.BitConverter.GetBytes(address.AOAddress);
            address.AOAddress += 8;
            address.AOCount += 4;
            config[17] = bytes[0];
            config[18] = bytes[1];
            config[19] = bytes[2];


            messages += 1; //2

            return config;
        }

    }

}
