/*
 * Extends the tree node into a leaf tag that carries an ID, access flags, a sampling time and
 * addressing fields; the constructor switches Type to LEAF after the base constructor has set
 * BRANCH.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace QUASAREN
{
	[FieldSchema("OPCSketch.Namespace.tag")]
	public class NMStag : NMSnode
	{
		public enum AccessRightsTypes : uint
		{
			OPC_READABLE = 1,
			OPC_WRITEABLE = 2
		};

		[BinSerializable(100)]
		public uint ID;
		
		[BinSerializable(101)]
		[FieldCombo("Access")]
		public uint AccessRights;

		private ushort m_SamplingTime;
		
		[BinSerializable(102)]
		[FieldText("SamplingTime", ExTextBox.Filters.UNSIGNED_INTEGER, 0)]
		public ushort SamplingTime
		{
			get
			{
				return m_SamplingTime;
			}
			set
			{
				// Values of 50 or more are rounded down to a multiple of 5, so 57 becomes 55;
				// anything lower, including 0, falls back to 1000.
				if(value >= 50)  // min 50 ms
					m_SamplingTime = (ushort)(value - value % 5);
				else
					m_SamplingTime = 1000;
			}
		}

		[BinSerializable(103)]
		public ushort CanonicalDataType;
		
		[BinSerializable(104)]
		public ushort Code;

		[BinSerializable(105)]
		public uint Address;

		[BinSerializable(106)]
		public string strAddress;
		
		[BinSerializable(107)]
		public ushort Len;
		
		[BinSerializable(108)]
		public uint Mask;
		
		[BinSerializable(109)]
		[FieldCombo("Level")]
		public byte Level;

		[BinSerializable(110)]
		public ulong Reserved1;

		[BinSerializable(111)]
		public ulong Reserved2;	                    

		[BinSerializable(112)]
		public ArrayList EUInfo;
		
		
		public NMStag()
		{
			Type = (byte)Types.LEAF;
			SamplingTime = 1000; // (16 bits) (ms)
			Level = 1;
			// Both flags combined give 3.
			AccessRights = (uint)(AccessRightsTypes.OPC_READABLE | AccessRightsTypes.OPC_WRITEABLE); // (32 bits)
			Code = 1;
			Address = 0; // (32 bits)
			Len = 1;
			Mask = 0; // (32 bits)		
			// EUInfo is not created here and stays null.
			strAddress = "";
		}
	}
}
