/*
 * Stores a task's settings as two byte lists that are serialized by index:
 * SchedulerConfigurationBuffer (7 bytes) and ConfigurationBuffer (8 bytes). Each property reads or
 * writes a fixed byte range of one list. Multi-byte fields are split and joined with BitConverter,
 * so both buffers must already hold their full length before any property is used.
 */
using System;
using System.Collections;

namespace PLCSketch
{
	using LorleLor.Serialization;
	
	#region class: Module
	[FileVersion("CFG_V01")]
	public class Module
	#region empty
	{
		public enum ProgramTypes
		{
			/// <summary>
			/// These are enum ordinals only. ProgramType stores them in the buffer as 0x00, 0x01
			/// and 0x03.
			/// </summary>
			TERMINATE_PROGRAM = 0,
			INFINITE_PROGRAM_LIMITED_STACK,
			INFINITE_PROGRAM_UNLIMITED_STACK
		}
        /// <summary>
        /// Both lists hold boxed bytes. Every getter unboxes with (byte), so an element stored as
        /// any other type, such as an int, throws InvalidCastException.
        /// </summary>
        [BinSerializable(0)]
        public ArrayList ConfigurationBuffer;
        [BinSerializable(1)]
        public ArrayList SchedulerConfigurationBuffer;
        [BinSerializable(3)]
        public int Reference;

		public ProgramTypes ProgramType
		{
			get
			{
				// Bit 0 is tested first, so 0x02 alone still decodes as TERMINATE_PROGRAM. With
				// bit 0 set, bit 1 chooses between limited and unlimited stack.
				byte configbyte = (byte)SchedulerConfigurationBuffer[0];

				if ((configbyte & 0x01) == 0x01)
				{
					if ((configbyte & 0x02) == 0x02)
                        return ProgramTypes.INFINITE_PROGRAM_UNLIMITED_STACK;
					else
                        return ProgramTypes.INFINITE_PROGRAM_LIMITED_STACK;
				}
                return ProgramTypes.TERMINATE_PROGRAM;
			}
			set
			{
				switch (value)
				{
					case ProgramTypes.TERMINATE_PROGRAM:
						SchedulerConfigurationBuffer[0] = (byte)0x00;
						break;
					case ProgramTypes.INFINITE_PROGRAM_LIMITED_STACK:
						SchedulerConfigurationBuffer[0] = (byte)0x01;
						break;
					case ProgramTypes.INFINITE_PROGRAM_UNLIMITED_STACK:
						SchedulerConfigurationBuffer[0] = (byte)0x03;
						break;
				}
			}
		}
		/// <summary>
		/// Bytes [1..3] hold a 24-bit address, lowest byte first. On a little-endian host, setting
		/// 0x012345 stores 0x45, 0x23, 0x01. The fourth byte is dropped, so -1 reads back as
		/// 16777215.
		/// </summary>
		public int Address
		{
			get
			{
				byte[] buffer = {0, 0, 0 ,0};
				buffer[2] = (byte)SchedulerConfigurationBuffer[3];
				buffer[1] = (byte)SchedulerConfigurationBuffer[2];
				buffer[0] = (byte)SchedulerConfigurationBuffer[1];
				return BitConverter.ToInt32(buffer, 0);
			}
			set
			{
				byte[] buffer = BitConverter.GetBytes((uint)value);
				SchedulerConfigurationBuffer[3] = buffer[2];
				SchedulerConfigurationBuffer[2] = buffer[1];
				SchedulerConfigurationBuffer[1] = buffer[0];
			}
		}
		public byte ConfigBufferLength
		{
			get
			{
                return (byte)SchedulerConfigurationBuffer[4];
			}
			set
			{
                // Any value up to and including 8 is stored as 8, so 5 becomes 8 and 20 is kept.
                if (value <= 8)
					value = 8;
                SchedulerConfigurationBuffer[4] = value;
			}
		}
		public byte WorkingBufferLength
		{
			get
			{
				return (byte)SchedulerConfigurationBuffer[5];
			}
			set
			{
				// Any value up to and including 3 is stored as 3.
				if (value <= 3)
					value = 3;
				SchedulerConfigurationBuffer[5] = value;
			}
		}
		public byte BackupWorkingBufferLength
		{
			get
			{
				return (byte)SchedulerConfigurationBuffer[6];
			}
			set
			{
				SchedulerConfigurationBuffer[6] = value;
			}
		}
		public byte Cycles
		{
			get
			{
				return (byte)ConfigurationBuffer[4];
			}
			set
			{
				ConfigurationBuffer[4] = value;
			}
		}
		public byte Mask
		{
			get
			{
				return (byte)ConfigurationBuffer[3];
			}
			set
			{
				ConfigurationBuffer[3] = value;
			}
		}
		/// <summary>
		/// Uses the same 3-byte layout as Address, in ConfigurationBuffer[0..2].
		/// </summary>
		public int MaskAddress
		{
			get
			{
				byte[] buffer = {0, 0, 0 ,0};
				buffer[2] = (byte)ConfigurationBuffer[2];
				buffer[1] = (byte)ConfigurationBuffer[1];
				buffer[0] = (byte)ConfigurationBuffer[0];
				return BitConverter.ToInt32(buffer, 0);
			}
			set
			{
				byte[] buffer = BitConverter.GetBytes((uint)value);
				ConfigurationBuffer[2] = buffer[2];
				ConfigurationBuffer[1] = buffer[1];
				ConfigurationBuffer[0] = buffer[0];
			}
		}
		/// <summary>
		/// Only the low nibble of byte 5 is used. The setter keeps the high nibble, so 0xA7 with
		/// value 3 becomes 0xA3. Values of 16 or more are ignored without error.
		/// </summary>
		public byte StackSegment
		{
			get
			{
				return (byte)((byte)ConfigurationBuffer[5] & 0x0F);
			}
			set
			{
				if (value < 16)
					ConfigurationBuffer[5] = (byte)(((byte)ConfigurationBuffer[5] & 0xF0) | value);					
			}
		}
		/// <summary>
		/// Stored low byte first in [6] and [7]. For example, 1000 (0x03E8) puts 0xE8 in [6] and
		/// 0x03 in [7].
		/// </summary>
		public ushort QuantumTime
		{
			get
			{
				byte[] buffer = {0, (byte)ConfigurationBuffer[7]};
				buffer[0] = (byte)ConfigurationBuffer[6];
				return BitConverter.ToUInt16(buffer, 0);
			}
			set
			{
				byte[] buffer = BitConverter.GetBytes(value);
				ConfigurationBuffer[7] = buffer[1];
				ConfigurationBuffer[6] = buffer[0];
			}
		}

        /// <summary>
        /// The lists are filled with zeros before any setter runs, because every setter indexes
        /// into them. Reference starts at -1.
        /// </summary>
        public Module()
        {
            SchedulerConfigurationBuffer = new ArrayList();
            SchedulerConfigurationBuffer.AddRange(new byte[] { 0, 0, 0, 0, 0, 0, 0 });
          
            ConfigurationBuffer = new ArrayList();
            ConfigurationBuffer.AddRange(new byte[] { 0, 0, 0, 0, 0, 0, 0, 0 });

            ProgramType = ProgramTypes.TERMINATE_PROGRAM;
            ConfigBufferLength = 8;
            WorkingBufferLength = 3;
            BackupWorkingBufferLength = 0;
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            Reference = -1;
        }
    }
    #endregion
    #endregion
}
