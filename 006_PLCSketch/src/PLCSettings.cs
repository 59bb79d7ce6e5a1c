/*
 * Keeps a PLC project's configuration as fixed-layout byte buffers and turns it into the byte
 * blocks and the settings tree that the rest of the program uses. PLCSettings gathers one object
 * per settings area. Each area class owns a public Buffer, and its properties are only views that
 * read and write bits and bytes of that buffer, so the buffer alone holds the state. The
 * Get...Buffer methods combine these buffers with the board, ADC and DAC lists of the attached
 * Plc, so Plc must be assigned before any of them is called. GetSettingNodes exposes the area
 * objects as tree nodes, and Clone copies the whole set through a serialize and deserialize round
 * trip.
 */
using System;

namespace PLCSketch
{
    using System.Collections;
    using System.Windows.Forms;
    using System.IO;

    using LorleLor.Serialization;
    using RalroVio.Controls;
    
    /// <summary>
    /// Aggregates every settings area. The twelve fields carrying BinSerializable indices 0 to 11
    /// are what the BinarySerializer in Clone works with; Plc and Upload carry no such index.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class PLCSettings : ICloneable
    {
      /// <summary>
      /// Serial1 and Serial2 are two separate instances of the same 11-byte layout, and both are
      /// listed under the communication group in GetSettingNodes.
      /// </summary>
      [BinSerializable(0)] public PLCSettingsSerial Serial1;
		  [BinSerializable(1)] public PLCSettingsSerial Serial2;
      [BinSerializable(2)] public PLCSettingsMemIOProtection MemIOProtection;
      [BinSerializable(3)] public PLCSettingsFlashProtection FlashProtection;
      [BinSerializable(4)] public PLCSettingsKernel Kernel;
      [BinSerializable(5)] public PLCSettingsScheduler Scheduler;
      [BinSerializable(6)] public PLCSettingsBoards Boards;
		  [BinSerializable(7)] public PLCSettingsExchangeData ExchangeData;
      /// <summary>
      /// Untyped lists; none of them is placed in the tree that GetSettingNodes builds.
      /// </summary>
      [BinSerializable(8)] public ArrayList ADCBoards;
      [BinSerializable(9)] public ArrayList DACBoards;
      [BinSerializable(10)] public ArrayList IOBoards;
      [BinSerializable(11)]  public ArrayList ADCsSettings;
        
      /// <summary>
      /// Null after construction. GetDACBoardBuffer, GetADCBoardBuffer, GetExchangeDataBuffer and
      /// GetADCProcessBoardBuffer all dereference it directly, so it must be set before they are
      /// called.
      /// </summary>
      public PLC Plc;
      public bool Upload;
        
        /// <summary>
        /// Each area constructor fills its own buffer with defaults, so a new PLCSettings already
        /// holds a complete default configuration in bytes.
        /// </summary>
        public PLCSettings()
        {
            ADCsSettings = new ArrayList();

            Serial1 = new PLCSettingsSerial();
            Serial2 = new PLCSettingsSerial();
            MemIOProtection = new PLCSettingsMemIOProtection();
            FlashProtection = new PLCSettingsFlashProtection();
            Kernel = new PLCSettingsKernel();
            Scheduler = new PLCSettingsScheduler();
            ADCBoards = new System.Collections.ArrayList();;
            this.Boards = new PLCSettingsBoards();
            ExchangeData = new PLCSettingsExchangeData();

            Plc = null;
        }

        /// <summary>
        /// Packs the DAC configuration into a byte block of the requested size. The out parameter
        /// is always assigned, and the method returns true whenever it does not throw.
        /// </summary>
        public bool GetDACBoardBuffer(out byte[] buffer, int size)
        {
            // New bytes are all zero, so only set bits carry meaning. When a BoardDAC0808I is
            // present, size must be at least 5. It must also give one byte per eight DACs,
            // otherwise an IndexOutOfRangeException is thrown.
            buffer = new byte[size];

            // Board presence sets bit 0 of byte 0 and bit 0 of byte 4. Bit 2 of byte 4 is added
            // only when the board's Fast flag is on.
            if (Plc.Boards.Contains(typeof (BoardDAC0808I)))
            {
                buffer[0] |= 0x01;

                BoardDAC0808I board =
                    (BoardDAC0808I) Plc.Boards.Get(typeof (BoardDAC0808I));

                buffer[4] |= 0x01;
                if (board.Fast)
                {
                    buffer[4] |= 0x04;
                }
            } 

            int index = 0;
            int offSet = 0;
            
            // One bit per DAC in list order, set only for Digital DACs. For example, the tenth DAC
            // (index 9) maps to offset 9/8 = 1 and bit 9 % 8 = 1, so a digital one ORs 0x02 into
            // buffer[1].
            foreach (DAC dac in Plc.Boards.DACs)
            {
                offSet = index/8;
                if (dac.Digital)
                {
                    buffer[offSet] |= (byte)(1 << (index % 8)); 
                }

                index++;
            }
            return true;
        }

        /// <summary>
        /// Builds the ADC board block. Always returns true and always assigns the out parameter.
        /// </summary>
        public bool GetADCBoardBuffer(out byte[] buffer, int size)
        {
            // Every byte is preset to 0xFF. With size 0 and a BoardADC0812I present, the write to
            // byte 0 throws an IndexOutOfRangeException.
            buffer = new byte[size];

            for (int i = 0; i < buffer.Length; i++)
            {
                buffer[i] = 0xFF;
            }
            if (Plc.Boards.Contains(typeof(BoardADC0812I)))
            {
                buffer[0] |= 0x01;                
            } 
            return true;
        }

      /// <summary>
      /// Returns three top-level nodes, for general, communication and protection. Each top-level
      /// node wraps a PLCSettingsGroup that carries a localized title and help text from
      /// App.Resources. Its children wrap the area objects held in this instance's fields, each
      /// with an image index from Images and a localized label.
      /// </summary>
      public System.Windows.Forms.TreeNode[] GetSettingNodes()
        {
            TreeNode[] nodes = new TreeNode[3];

            // The group variable is reassigned for each section, but every top-level node is given
            // its own new PLCSettingsGroup instance.
            PLCSettingsGroup group =
                new PLCSettingsGroup(App.Resources.GetString(
                                         "STRING_GENERAL_GROUP_TITLE"),
                                     App.Resources.GetString(
                                         "STRING_GENERAL_GROUP_HELP"));

            nodes[0] = new SettingNode(group, (int) Images.Group,
                                       App.Resources.GetString(
                                           "STRING_GENERAL_GROUP_TITLE"));

            // The general group holds Kernel, Scheduler and Boards, in that order, all with the
            // General image.
            nodes[0].Nodes.Add(new SettingNode(Kernel, (int) Images.General,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_KERNEL")));

            nodes[0].Nodes.Add(new SettingNode(Scheduler,
                                               (int) Images.General,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_SCHEDULER")));

            nodes[0].Nodes.Add(new SettingNode(Boards,
                                               (int) Images.General,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_BOARDS")));
            nodes[0].Expand();

            group =
                new PLCSettingsGroup(App.Resources.GetString(
                                         "STRING_COMUNICATION_GROUP_TITLE"),
                                     App.Resources.GetString(
                                         "STRING_COMUNICATION_GROUP_HELP"));

            nodes[1] = new SettingNode(group, (int) Images.Group,
                                       App.Resources.GetString(
                                           "STRING_COMUNICATION_GROUP_TITLE"));
            // The communication group lists both serial ports and then ExchangeData, all three
            // with the SerialPort image.
            nodes[1].Nodes.Add(new SettingNode(Serial1,
                                               (int) Images.SerialPort,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_SERIALPORT1")));

            nodes[1].Nodes.Add(new SettingNode(Serial2,
                                               (int) Images.SerialPort,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_SERIALPORT2")));

            nodes[1].Nodes.Add(new SettingNode(ExchangeData,
                                               (int) Images.SerialPort,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_EXCHANGEDATA")));
            nodes[1].Expand();

            group =
                new PLCSettingsGroup(App.Resources.GetString(
                                         "STRING_PROTECTION_GROUP_TITLE"),
                                     App.Resources.GetString(
                                         "STRING_PROTECTION_GROUP_HELP"));

            nodes[2] = new SettingNode(group, (int) Images.Group,
                                       App.Resources.GetString(
                                           "STRING_PROTECTION_GROUP_TITLE"));

            // The protection group lists FlashProtection before MemIOProtection, both with the
            // Protection image.
            nodes[2].Nodes.Add(new SettingNode(FlashProtection,
                                               (int) Images.Protection,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_FLASHPROTECTION")));
            nodes[2].Nodes.Add(new SettingNode(MemIOProtection,
                                               (int) Images.Protection,
                                               App.Resources.GetString(
                                                   "STRING_PLCSETTINGS_MEMIOPROTECTION")));
            nodes[2].Expand();

            return nodes;
        }

    	/// <summary>
    	/// Values are cast to int and passed to SettingNode as image indexes, so their numbers are
    	/// positions rather than flags. Only SerialPort, Protection, Group and General are used in
    	/// this file.
    	/// </summary>
    	enum Images
    	{
      		SerialPort = 0,
    		Protection = 1,
    		Group = 2,
    		General = 3, 
    		Modules = 4,
    		ADCModule = 5,
    		DACModule = 6,
    		ADC = 7,
    		DAC = 8
    	}

    	/// <summary>
    	/// Builds the exchange-data block from the Plc's role and contents. Bytes other than the
    	/// flags set below stay zero.
    	/// </summary>
    	public byte[] GetExchangeDataBuffer(int size)
		{
			 // Bytes 0 to 4 are written explicitly, so size must be at least 5 or an
			 // IndexOutOfRangeException is thrown. A new array is already zero, so these writes
			 // only make the layout visible.
			 byte[] buffer = new byte[size];

        buffer[0] = 0x00;
        buffer[1] = 0x00;
        buffer[2] = 0x00;
        buffer[3] = 0x00;
        buffer[4] = 0x00;

        // Every condition sets the same bit 0 of byte 0, so the bit is the OR of the conditions. A
        // master counts shared variables, remote boards and message blocks. A non-master ignores
        // shared variables and checks only remote boards, then message blocks.
        if(Plc.Master)
        {
          if(Plc.Project.SharedVariables.Variables.Count > 0)
             buffer[0] |= 0x01;
          if(Plc.ExistsRemoteBoards())
             buffer[0] |= 0x01;
          if(Plc.ExistsMessageBlocks())
             buffer[0] |= 0x01;
        }
        else
        {
          if(Plc.ExistsRemoteBoards())
             buffer[0] |= 0x01;
          else if(Plc.ExistsMessageBlocks())
             buffer[0] |= 0x01;
        }
        // Bus boards are reported separately in bit 0 of byte 3, for both master and non-master
        // PLCs.
        if(Plc.ExistsBusBoards())
        {
          buffer[3] |= 0x01;
        }

				return buffer;
		}
		
		/// <summary>
		/// Builds the ADC processing block. Byte 0 holds the ADC count, each following byte holds
		/// one ADC's flags, and the last byte copies the Boards settings byte. Returns false when
		/// the Plc has more ADCs than Plc.MaxAI.
		/// </summary>
		public virtual bool GetADCProcessBoardBuffer(out byte[] buffer, 
            ref int size)
        {
            // Adds one byte for the trailing Boards byte. Because size is passed by ref, the
            // caller sees the enlarged length. For example, 4 becomes 5.
            size += 1;

			buffer = new byte[size];

			// The 0xFF preset stays in any byte between the last ADC and the trailing byte.
			for(int i = 0; i < buffer.Length; i++)
			{
				buffer[i] = 0xFF;
			}

			int ADCCount = 0;
			int offSet = 1;
			// ADC i is written at offset i + 1. With an incoming size N, the ADC bytes stay apart
			// from the trailing byte only while the count is at most N - 1. A count above N runs
			// past the array and throws before the MaxAI check is reached.
			foreach(ADC adc in Plc.Boards.ADCs)
			{
        // Clears the byte first, so only the two flags below can be set in it.
        buffer[offSet] = 0x00;
                
        // Bit 6 (0x40) is set only when SensorID is exactly 0x8000.
        if(adc.SensorID == 0x8000)
        {
          buffer[offSet] |= 0x40;
        }

        // Bit 7 (0x80) marks remote averaging.
        if(adc.RemoteAverage)
        {
          buffer[offSet] |= 0x80;
        }

				offSet ++;
				ADCCount ++;
			}
			// The check runs only after the loop. On false, byte 0 still holds 0xFF and the
			// trailing Boards byte has not been copied.
			if(ADCCount > Plc.MaxAI)
			{
				return false;
			}
	
			// Example: incoming size 4 and two ADCs, the first with RemoteAverage. The result is
			// {2, 0x80, 0x00, 0xFF, Boards.Buffer[0]}. The cast keeps only the low 8 bits of the
			// count.
			buffer[0] = (byte)ADCCount;
            // Boards.Buffer[0] packs processing (bit 0), sampling time (bits 1 to 2) and the
            // inverted correction flag (bit 3). With constructor defaults it is 0x0F.
            buffer[size-1] = this.Boards.Buffer[0];
			return true;
		}

        /// <summary>
        /// Creates a copy of the actual instance
        /// </summary>
        /// <returns>returns a copy of the actual instance</returns>
        public virtual object Clone()
        {
            // The copy is made by writing this instance to an in-memory stream with
            // BinarySerializer and reading it back, not by a member-wise copy.
            MemoryStream memStream = new MemoryStream();
            BinarySerializer binformat = new BinarySerializer();
            binformat.Serialize(memStream, this);
            // Rewinds the stream; without this, Deserialize would start at the end of the data
            // just written.
            memStream.Position = 0;
            PLCSettings newProject = (PLCSettings)binformat.Deserialize(memStream);
            memStream.Close();
            return newProject;
        }
    }


    /// <summary>
    /// Holds only the title and help text shown for a top-level group node in GetSettingNodes; it
    /// carries no settings.
    /// </summary>
    public class PLCSettingsGroup
    {
        public string Title;
        public string Help;

        public PLCSettingsGroup(string title, string help)
        {
            Title = title;
            Help = help;
        }
    }

    /// <summary>
    /// Serial Settings
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsSerial
    {
        /// <summary>
        /// The index of the byte array where the Serial settings 
        /// are stored
        /// </summary>
        private const int SETTINGS = 0;
        /// <summary>
        /// The index of the byte array where L byte of the baudrate 
        /// is stored
        /// </summary>
        private const int BRG_L = 1;
        /// <summary>
        /// The index of the byte array where the H byte of the 
        /// baudrate is stored
        /// </summary>
        private const int BRG_H = 2;
        /// <summary>
        /// The index of the byte array where L byte of the L2 settings 
        /// is stored
        /// </summary>
        private const int L2_SETTINGS = 3;
        /// <summary>
        /// The index of the byte array where L byte of the to message
        /// </summary>
        private const int TO_MESSAGE = 4;
        /// <summary>
        /// The index of the byte array where L byte of the password
        /// </summary>
        public const int PASSWORD = 7;

        /// <summary>
        /// The byte array where the Serial Settings are stored
        /// </summary>
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Gets or sets the baudrate
        /// </summary>
        [FieldCombo("Baudrate")]
        public int Baudrate
        {
            // Stores the baud-rate generator value brg = CPU_CLOCK_FREQUENCY / (baud * 16),
            // truncated to 16 bits. The low byte goes to index 1 and the high byte to index 2. For
            // 9600 baud, brg is CPU_CLOCK_FREQUENCY / 153600.
            set
            {
                UInt16 brg = (UInt16)(Project.Parameters.CPU_CLOCK_FREQUENCY / (value * 16f));
                Buffer[BRG_L] = (byte) (brg & 0xFF);
                Buffer[BRG_H] = (byte) ((brg & 0xFF00) >> 8);
            }
            get
            {
                int br;
                // Reads indexes 1 and 2 through BitConverter, which uses host byte order. This
                // matches the setter's explicit low and high order on little-endian hosts.
                UInt16 brg = System.BitConverter.ToUInt16(Buffer, BRG_L);
                br = (UInt16)(Project.Parameters.CPU_CLOCK_FREQUENCY / (brg * 16));
                // The rate recomputed from brg is rarely exact, so it is snapped to the standard
                // rate whose window contains it. For example, 9615 falls in 9500 to 9700 and
                // returns 9600. Any value outside every window falls through to 9600.
                if (br >= 100 && br <= 120)
                {
                    return 110;
                }
                if (br >= 250 && br <= 350)
                {
                    return 300;
                }
                if (br >= 1100 && br <= 1300)
                {
                    return 1200;
                }
                if (br >= 2300 && br <= 2500)
                {
                    return 2400;
                }
                if (br >= 4700 && br <= 4900)
                {
                    return 4800;
                }
                if (br >= 9500 && br <= 9700)
                {
                    return 9600;
                }
                if (br >= 19100 && br <= 19300)
                {
                    return 19200;
                }
                if (br >= 38300 && br <= 38500)
                {
                    return 38400;
                }
                if (br >= 57500 && br <= 57700)
                {
                    return 57600;
                }
                return 9600;
            }
        }

        /// <summary>
        /// Gets or sets the data bits
        /// </summary>
        [FieldCombo("DataBits")]
        public byte DataBits
        {
            // Data bits are bits 0 to 1 of byte 0. The setter clears bits 0, 1 and 5 to 7, then
            // ORs in the value unshifted, so callers pass 0 to 3. Any higher bits in the value
            // land in the neighbouring fields.
            set { Buffer[SETTINGS] = (byte) ((Buffer[SETTINGS] & ~227) | value); }
            get { return (byte) (Buffer[SETTINGS] & 3); }
        }
        /// <summary>
        /// Gets or sets the stop bits 
        /// </summary>
        [FieldCombo("StopBits")]
        public byte StopBits
        {
            // Stop bits use bit 2, and the getter returns 0 or 4. The setter clears bits 2 and 5
            // to 7 and ORs in the value as given, so the value must already be shifted, for
            // example 4, not 1.
            set { Buffer[SETTINGS] = (byte) ((Buffer[SETTINGS] & ~228) | value); }
            get { return (byte) (Buffer[SETTINGS] & 4); }
        }
        /// <summary>
        /// Gets or sets the parity bit
        /// </summary>
        [FieldCombo("ParityBit")]
        public byte ParityBit
        {
            // Parity uses bits 3 to 4, and the getter returns 0, 8, 16 or 24. The setter clears
            // bits 3 to 7 and ORs in a pre-shifted value.
            set { Buffer[SETTINGS] = (byte) ((Buffer[SETTINGS] & ~248) | value); }
            get { return (byte) (Buffer[SETTINGS] & 24); }
        }

        /// <summary>
        /// Gets or sets the enable modbus
        /// </summary>
        [FieldCombo("EnableModbus")]
        public byte EnableModbus
        {
            // Byte 3 packs three one-bit flags: Modbus in bit 0, end-message control in bit 1 and
            // password commands in bit 2. Each setter clears its own bit and ORs in the raw value.
            set { Buffer[L2_SETTINGS] = (byte)((Buffer[L2_SETTINGS] & ~1) | value); }
            get { return (byte)(Buffer[L2_SETTINGS] & 1); }
        }

        /// <summary>
        /// Gets or sets the end message control
        /// </summary>
        [FieldCombo("EndMessageControl")]
        public byte EndMessageControl
        {
            // The getter returns 0 or 2. The setter expects 2, not 1, to turn the flag on, because
            // the value is ORed in unshifted.
            set { Buffer[L2_SETTINGS] = (byte)((Buffer[L2_SETTINGS] & ~2) | value); }
            get { return (byte)(Buffer[L2_SETTINGS] & 2);}
        }

        [FieldCombo("TimeoutMessage")]
        public byte TimeoutMessage
        {
            // Uses the whole of byte 4, so the masks keep every bit of the value.
            set { Buffer[TO_MESSAGE] = (byte)((Buffer[TO_MESSAGE] & ~255) | value); }
            get { return (byte)(Buffer[TO_MESSAGE] & 255);}
        }
        
        /// <summary>
        /// Gets or sets the enable password commands
        /// </summary>
        [FieldCombo("EnablePassword")]
        public byte EnablePassword
        {
            // The getter returns 0 or 4. Setting it on requires passing 4.
            set { Buffer[L2_SETTINGS] = (byte)((Buffer[L2_SETTINGS] & ~4) | value); }
            get { return (byte)(Buffer[L2_SETTINGS] & 4); }
        }
        /// <summary>
        /// Gets or sets the password for the commands
        /// </summary>
        [FieldText("Password", ExTextBox.Filters.Numeric, 6)]
        public int Password
        {
            // Stores the low three bytes of the int at indexes 7 to 9 in host byte order. For
            // example, 123456 = 0x01E240 is stored as 0x40, 0xE2, 0x01. The fourth byte is
            // dropped, so values above 0xFFFFFF do not read back unchanged.
            set 
            {
                byte[] password = System.BitConverter.GetBytes(value);
                Buffer[PASSWORD] = password[0];
                Buffer[PASSWORD + 1] = password[1];
                Buffer[PASSWORD + 2] = password[2];
            }
            get 
            {
                // Rebuilds the int with a zero top byte, so the getter always returns a value from
                // 0 to 16777215.
                return System.BitConverter.ToInt32(new byte[4] {Buffer[PASSWORD], Buffer[PASSWORD + 1], Buffer[PASSWORD + 2], 0}, 0);
            }
        }

        public PLCSettingsSerial()
        {
            // The buffer must exist before the setters below, because each of them indexes it.
            // Indexes 5, 6 and 10 are never written by this class. With these defaults, byte 0
            // becomes 0x03, byte 3 becomes 0x01 and byte 4 becomes 2.
            Buffer = new byte[11];
            Baudrate = 9600;
            DataBits = 3;
            StopBits = 0;
            ParityBit = 0;
            EnableModbus = 1;
            EndMessageControl = 0;
            TimeoutMessage = 2;
            EnablePassword = 0;
            Password = 0;
        }
    }

    /// <summary>
    /// Represents the boards that are in the project
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsBoards
    {
        /// <summary>
        /// The array of bytes where this struct is serialized
        /// </summary>
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Gets or sets the ADCSamplingTime
        /// </summary>
        [FieldCombo("ADCSampleTime")]
        public byte ADCSamplingTime
        {
            // Sampling time is bits 1 to 2 of byte 0. The setter clears those bits and ORs in
            // value << 1, and the getter shifts bit 0 out. For example, 3 becomes 0x06. Values
            // above 3 spill into bit 3, the correction flag.
            set { Buffer[0] = (byte) ((Buffer[0] & ~6) | value << 1); }
            get { return (byte)((Buffer[0] & 7) >> 1); }
        }
        /// <summary>
        /// Gets or sets the ADCEnableProcessing
        /// </summary>
        [FieldCombo("ADCEnableProcessing")]
        public bool ADCEnableProcessing
        {
            set
            {
                if (value)
                {
                    Buffer[0] |= 1;
                }
                else
                {
                    // unchecked is needed because ~1 is the int -2, and a constant conversion to
                    // byte would otherwise not compile.
                    Buffer[0] &= unchecked((byte) ~1);
                }
            }
            get { return ((Buffer[0] & 1) == 1); }
        }
        /// <summary>
        /// Gets or sets the ADCEnableCorrect
        /// </summary>
        [FieldCombo("ADCEnableCorrect")]
        public bool ADCEnableCorrect
        {
            // Stored inverted in bit 3: a set bit means correction is off, and a clear bit means
            // it is on.
            set
            {
                if (!value)
                {
                    Buffer[0] |= 8;
                }
                else
                {
                    Buffer[0] &= unchecked((byte)~8);
                }
            }
            get { return ((Buffer[0] & 8) != 8); }
        }

        public PLCSettingsBoards()
        {
            // Only byte 0 of the five is used by these properties. The defaults build it as 0x06
            // (sampling 3), then 0x07 (processing on), then 0x0F (correction off sets bit 3).
            Buffer = new byte[5];

            ADCSamplingTime = 0x03;
            ADCEnableProcessing = true;
            ADCEnableCorrect = false;
        }
    }

    /// <summary>
    /// Represents the MemIOProtection
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsMemIOProtection
    {
        /// <summary>
        /// The offset for the begining of the Memory segments
        /// </summary>
        public const int MEM_START = 0;
        /// <summary>
        /// The offset for the begining of the IO segments
        /// </summary>
        public const int IO_START = 30;

        /// <summary>
        /// The array of bytes where this struct is serialized
        /// </summary>
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Each IO segment bound is 16 bits at IO_START plus 2 per bound, in host byte order. The
        /// five begin/end pairs fill indexes 30 to 49, which ends exactly at the 50-byte buffer.
        /// The getter reads through ToInt16, so a stored 40000 reads back as -25536.
        /// </summary>
        [FieldText("IOSegment1Begin", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment1Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START] = segment[0];
                Buffer[IO_START + 1] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START], Buffer[IO_START + 1] }, 0);
            }
        }

        [FieldText("IOSegment1End", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment1End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 2] = segment[0];
                Buffer[IO_START + 3] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 2], Buffer[IO_START + 3] }, 0);
            }
        }

        [FieldText("IOSegment2Begin", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment2Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 4] = segment[0];
                Buffer[IO_START + 5] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 4], Buffer[IO_START + 5] }, 0);
            }
        }

        [FieldText("IOSegment2End", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment2End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 6] = segment[0];
                Buffer[IO_START + 7] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 6], Buffer[IO_START + 7] }, 0);
            }
        }

        [FieldText("IOSegment3Begin", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment3Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 8] = segment[0];
                Buffer[IO_START + 9] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 8], Buffer[IO_START + 9] }, 0);
            }
        }

        [FieldText("IOSegment3End", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment3End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 10] = segment[0];
                Buffer[IO_START + 11] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 10], Buffer[IO_START + 11] }, 0);
            }
        }

        [FieldText("IOSegment4Begin", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment4Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 12] = segment[0];
                Buffer[IO_START + 13] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 12], Buffer[IO_START + 13] }, 0);
            }
        }

        [FieldText("IOSegment4End", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment4End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 14] = segment[0];
                Buffer[IO_START + 15] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 14], Buffer[IO_START + 15] }, 0);
            }
        }

        [FieldText("IOSegment5Begin", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment5Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 16] = segment[0];
                Buffer[IO_START + 17] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 16], Buffer[IO_START + 17] }, 0);
            }
        }

        [FieldText("IOSegment5End", ExTextBox.Filters.Numeric, 4)]
        public int IOSegment5End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[IO_START + 18] = segment[0];
                Buffer[IO_START + 19] = segment[1];
            }
            get
            {
                return System.BitConverter.ToInt16(new byte[2] { Buffer[IO_START + 18], Buffer[IO_START + 19] }, 0);
            }
        }

        /// <summary>
        /// Each memory segment bound is 24 bits, three bytes per bound from MEM_START. Three
        /// begin/end pairs fill indexes 0 to 17. The top byte of the int is dropped and rebuilt as
        /// zero, so -1 reads back as 16777215.
        /// </summary>
        [FieldText("MemSegment1Begin", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment1Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START] = segment[0];
                Buffer[MEM_START + 1] = segment[1];
                Buffer[MEM_START + 2] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START], Buffer[MEM_START + 1], Buffer[MEM_START + 2], 0 }, 0);
            }
        }

        [FieldText("MemSegment1End", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment1End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START + 3] = segment[0];
                Buffer[MEM_START + 4] = segment[1];
                Buffer[MEM_START + 5] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START + 3], Buffer[MEM_START + 4], Buffer[MEM_START + 5], 0 }, 0);
            }
        }

        [FieldText("MemSegment2Begin", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment2Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START + 6] = segment[0];
                Buffer[MEM_START + 7] = segment[1];
                Buffer[MEM_START + 8] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START + 6], Buffer[MEM_START + 7], Buffer[MEM_START + 8], 0 }, 0);
            }
        }

        [FieldText("MemSegment2End", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment2End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START + 9] = segment[0];
                Buffer[MEM_START + 10] = segment[1];
                Buffer[MEM_START + 11] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START + 9], Buffer[MEM_START + 10], Buffer[MEM_START + 11], 0 }, 0);
            }
        }

        [FieldText("MemSegment3Begin", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment3Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START + 12] = segment[0];
                Buffer[MEM_START + 13] = segment[1];
                Buffer[MEM_START + 14] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START + 12], Buffer[MEM_START + 13], Buffer[MEM_START + 14], 0 }, 0);
            }
        }

        [FieldText("MemSegment3End", ExTextBox.Filters.Numeric, 6)]
        public int MemSegment3End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[MEM_START + 15] = segment[0];
                Buffer[MEM_START + 16] = segment[1];
                Buffer[MEM_START + 17] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[MEM_START + 15], Buffer[MEM_START + 16], Buffer[MEM_START + 17], 0 }, 0);
            }
        }

        public PLCSettingsMemIOProtection()
        {
            // Indexes 18 to 29 lie between the memory and IO areas and are not written by any
            // property. The defaults give every IO segment 199 to 239 and every memory segment 0
            // to 0x7FFFFF, stored as 0xFF, 0xFF, 0x7F.
            Buffer = new byte[50];
            IOSegment1Begin = 199;
            IOSegment1End = 239;
            IOSegment2Begin = 199;
            IOSegment2End = 239;
            IOSegment3Begin = 199;
            IOSegment3End = 239;
            IOSegment4Begin = 199;
            IOSegment4End = 239;
            IOSegment5Begin = 199;
            IOSegment5End = 239;

            MemSegment1Begin = 0;
            MemSegment1End = 0x7FFFFF;
            MemSegment2Begin = 0;
            MemSegment2End = 0x7FFFFF;
            MemSegment3Begin = 0;
            MemSegment3End = 0x7FFFFF;
        }
    }

    /// <summary>
    /// Represents the protected flash memory segments
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsFlashProtection
    {
        /// <summary>
        /// The array of bytes where this struct is serialized
        /// </summary>
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// The index in the array where the flash password is stored
        /// </summary>
        public const int FLASH_PASSWORD = 0;
        /// <summary>
        /// The index in the array where the flash segments start
        /// </summary>
        public const int FLASH_START = 2;
        /// <summary>
        /// The index in the array where the flash cancel segments start
        /// </summary>
        public const int FLASHCANCEL_START = 32;

        /// <summary>
        /// The memory protection word
        /// </summary>
        [FieldText("Flash_ProtE", ExTextBox.Filters.Hex, 8)]
        public byte Flash_ProtE
        {
            // Flash_ProtE and Flash_ProtD are raw single bytes at indexes 0 and 1, just before the
            // segment area that starts at FLASH_START.
            set { Buffer[FLASH_PASSWORD] = value; }
            get { return Buffer[FLASH_PASSWORD]; }
        }

        /// <summary>
        /// The memory protection word
        /// </summary>
        [FieldText("Flash_ProtD", ExTextBox.Filters.Hex, 8)]
        public byte Flash_ProtD
        {
            set { Buffer[FLASH_PASSWORD + 1] = value; }
            get { return Buffer[FLASH_PASSWORD + 1]; }
        }

        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel1Begin", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel1Begin
        {
            // Each cancel bound is one byte at indexes 32 to 37. The int is truncated by the cast,
            // so 300 is stored and read back as 44.
            set { Buffer[FLASHCANCEL_START] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START]; }
        }
        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel1End", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel1End
        {
            set { Buffer[FLASHCANCEL_START + 1] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START + 1]; }
        }

        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel2Begin", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel2Begin
        {
            set { Buffer[FLASHCANCEL_START + 2] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START + 2]; }
        }
        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel2End", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel2End
        {
            set { Buffer[FLASHCANCEL_START + 3] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START + 3]; }
        }

        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel3Begin", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel3Begin
        {
            set { Buffer[FLASHCANCEL_START + 4] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START + 4]; }
        }
        /// <summary>
        /// The segment number
        /// </summary>
        [FieldText("FlashSegmentCancel3End", ExTextBox.Filters.Numeric, 2)]
        public int FlashSegmentCancel3End
        {
            set { Buffer[FLASHCANCEL_START + 5] = (byte)value; }
            get { return Buffer[FLASHCANCEL_START + 5]; }
        }

        /// <summary>
        /// Each flash segment bound is 24 bits, three bytes per bound from FLASH_START. Three pairs
        /// fill indexes 2 to 19, and the top byte of the int is dropped. For example, 0x018000 is
        /// stored as 0x00, 0x80, 0x01.
        /// </summary>
        [FieldText("FlashSegment1Begin", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment1Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START] = segment[0];
                Buffer[FLASH_START + 1] = segment[1];
                Buffer[FLASH_START + 2] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START], Buffer[FLASH_START + 1], Buffer[FLASH_START + 2], 0 }, 0);
            }
        }

        [FieldText("FlashSegment1End", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment1End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START + 3] = segment[0];
                Buffer[FLASH_START + 4] = segment[1];
                Buffer[FLASH_START + 5] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START + 3], Buffer[FLASH_START + 4], Buffer[FLASH_START + 5], 0 }, 0);
            }
        }

        [FieldText("FlashSegment2Begin", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment2Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START + 6] = segment[0];
                Buffer[FLASH_START + 7] = segment[1];
                Buffer[FLASH_START + 8] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START + 6], Buffer[FLASH_START + 7], Buffer[FLASH_START + 8], 0 }, 0);
            }
        }
        [FieldText("FlashSegment2End", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment2End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START + 9] = segment[0];
                Buffer[FLASH_START + 10] = segment[1];
                Buffer[FLASH_START + 11] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START + 9], Buffer[FLASH_START + 10], Buffer[FLASH_START + 11], 0 }, 0);
            }
        }
        [FieldText("FlashSegment3Begin", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment3Begin
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START + 12] = segment[0];
                Buffer[FLASH_START + 13] = segment[1];
                Buffer[FLASH_START + 14] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START + 12], Buffer[FLASH_START + 13], Buffer[FLASH_START + 14], 0 }, 0);
            }
        }
        [FieldText("FlashSegment3End", ExTextBox.Filters.Numeric, 6)]
        public int FlashSegment3End
        {
            set
            {
                byte[] segment = System.BitConverter.GetBytes(value);
                Buffer[FLASH_START + 15] = segment[0];
                Buffer[FLASH_START + 16] = segment[1];
                Buffer[FLASH_START + 17] = segment[2];
            }
            get
            {
                return System.BitConverter.ToInt32(new byte[4] { Buffer[FLASH_START + 15], Buffer[FLASH_START + 16], Buffer[FLASH_START + 17], 0 }, 0);
            }
        }

        public PLCSettingsFlashProtection()
        {
            // Of the 42 bytes, indexes 20 to 31 and 38 to 41 are not written by any property. The
            // defaults set ProtE 0xFF, ProtD 0x3F, every segment 0x018000 to 0x01FFFF and every
            // cancel range 0x60 to 0x7F.
            Buffer = new byte[42];
            Flash_ProtE = 0xFF;
            Flash_ProtD = 0x3F;
            FlashSegment1Begin = 0x018000;
            FlashSegment1End = 0x01FFFF;
            FlashSegment2Begin = 0x018000;
            FlashSegment2End = 0x01FFFF;
            FlashSegment3Begin = 0x018000;
            FlashSegment3End   = 0x01FFFF;
            FlashSegmentCancel1Begin = 0x60;
            FlashSegmentCancel1End = 0x7F;
            FlashSegmentCancel2Begin = 0x60;
            FlashSegmentCancel2End = 0x7F;
            FlashSegmentCancel3Begin = 0x60;
            FlashSegmentCancel3End = 0x7F;
        }
    }

    /// <summary>
    /// Represents the scheduler settings
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsScheduler
    {
        /// <summary>
        /// The index of the array where the settings are stored
        /// </summary>
        public const int SETTINGS = 0;
        /// <summary>
        /// The index of the array where the cycle is stored
        /// </summary>
        public const int CYCLE = 1;
        /// <summary>
        /// The index of the array where the timeout is stored
        /// </summary>
        public const int TIMEOUT = 2;
        /// <summary>
        /// The array of bytes where this struct is serialized
        /// </summary>
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Gets or sets the EnableScheduler
        /// </summary>
        [FieldCombo("EnableScheduler")]
        public byte EnableScheduler
        {
            // Enable flag in bit 0 of byte 0. The value is ORed in unshifted, so only 0 or 1 keeps
            // the other bits untouched.
            set { Buffer[SETTINGS] = (byte) ((Buffer[SETTINGS] & ~1) | value); }
            get { return (byte) (Buffer[SETTINGS] & 1); }
        }

        /// <summary>
        /// Gets or sets the SchedulerCycle
        /// </summary>
        [FieldCombo("SchedulerCycle")]
        public byte SchedulerCycle
        {
            // The cycle uses the whole of byte 1, with no masking.
            set { Buffer[CYCLE] = value; }
            get { return Buffer[CYCLE]; }
        }

        /// <summary>
        /// Gets or sets the SchedulerTimeoutMinute
        /// </summary>
        [FieldCombo("SchedulerTimeoutMinute")]
        public bool SchedulerTimeoutMinute
        {
            // Bit 7 of byte 2 is the minute flag, sharing the byte with the 7-bit timeout. Setting
            // or clearing it leaves bits 0 to 6 as they are.
            set
            {
                if (value)
                {
                    Buffer[TIMEOUT] |= 128;
                }
                else
                {
                    // 128 ^ 0xFF is 0x7F, a mask that clears only bit 7.
                    Buffer[TIMEOUT] &= (128 ^ 0xFF);
                }
                if (SchedulerTimeout > 127)
                {
                    SchedulerTimeout = 127;
                }
            }
            get { return ((Buffer[TIMEOUT] & 128) == 128); }
        }
        /// <summary>
        /// Gets or sets the SchedulerTimeout
        /// </summary>
        [FieldText("SchedulerTimeout", ExTextBox.Filters.Percent, 3)]
        public byte SchedulerTimeout
        {
            // Keeps bit 7 and replaces bits 0 to 6, so only 0 to 127 can be stored. For example,
            // 200 & 127 stores 72.
            set
            {
                Buffer[TIMEOUT] &= 128;
                Buffer[TIMEOUT] |= (byte)(value & 127);
            }
            get { return (byte)(Buffer[TIMEOUT] & 127); }
        }

        public PLCSettingsScheduler()
        {
            // The buffer must be allocated before the setters run. The defaults give byte 1 = 20,
            // byte 0 = 0x01, and byte 2 = 0x80 after the minute flag, then 0x85 after timeout 5.
            // Byte 3 is not used by any property.
            Buffer = new byte[4];
            SchedulerCycle = 20;
            EnableScheduler = 0x01;
            SchedulerTimeoutMinute = true;
            SchedulerTimeout = 5;
        }
    }

}
