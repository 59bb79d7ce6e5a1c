/*
 * Describes a named tree node whose children sit in the untyped Nodes list; a new node is a branch
 * with no children, and NMStag derives from it to form leaves.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace QUASAREN
{
	[FieldSchema("OPCSketch.Namespace.group")]
	public class NMSnode
	{
		/// <summary>
		/// Each mask sets one distinct bit, from bit 20 up to bit 25.
		/// </summary>
		protected const uint ID_MASK_ANALOG = 0x00100000;
		protected const uint ID_MASK_DIGITAL = 0x00200000;
		protected const uint ID_MASK_ENUMERATED = 0x00400000;
		protected const uint ID_MASK_BUFFER = 0x00800000;
		protected const uint ID_MASK_TIME = 0x01000000;
		protected const uint ID_MASK_BINARY = 0x02000000;
		
		public enum Types : int 
		{
			BRANCH = 0,
			LEAF = 1,
		};

		[BinSerializable(0)]
		public byte Type ;
			
		[BinSerializable(1)]
		[FieldText("Name", ExTextBox.Filters.DEFAULT, 50)]
		public string Name;

		[BinSerializable(2)]
		[FieldText("Des")]
		public string Description;
		
		[BinSerializable(9999)]
		public ArrayList Nodes;
		
		public NMSnode()
		{
			Type = (byte)Types.BRANCH;
			Nodes = new ArrayList();
			Description = "";
		}
	}
}
