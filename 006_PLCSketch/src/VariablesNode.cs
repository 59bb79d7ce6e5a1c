/*
 * Holds a list of PanelVariable entries and encodes them into a configuration buffer allocated at
 * 62 bytes. CreateBuffer lets the base class fill the header, writes the count, writes one 11-byte
 * record per variable through SetVariable starting at offset 18, and then CalcCheckSum sums those
 * records into bytes 16-17. Syncro and SyncroAddress copy settings from another VariablesNode
 * pairwise by list position. DisplayStringFilled overlays each variable's text on the padded
 * display string, and Clone copies through BinarySerializer with the ID cleared.
 */
using System;
using System.Text;
using System.Collections;
using System.Xml.Serialization;
using System.IO;

using LorleLor.Serialization;
using RalroVio.Controls;


using PLCSketch.Serialization;


namespace PLCSketch
{
	[XMLSerializableClass]
	public class VariablesNode : BaseNode
	{
		/// <summary>
		/// Each variable record takes 11 bytes after the 18-byte header, so NODE_LEN 62 leaves room
		/// for four records: 18 + 4 * 11 = 62.
		/// </summary>
		private const int VARIABLE_LEN = 11;
		private const int NODE_LEN = 62;
		
		[BinSerializable(100)]
		public ArrayList Variables;

		//------------------------------------------------------------------------------------------------------
		public byte VariablesCount
		{
			get { return (byte)Variables.Count; }
		}
		//-------------------------------------------------------------------------------------------------------
		public override int NodeLenToWrite
		{
			// Header plus records: three variables give 18 + 3 * 11 = 51 bytes, the same range
			// that CalcCheckSum sums past the header.
			get { return 18 + Variables.Count * VARIABLE_LEN; }
		}
		//-------------------------------------------------------------------------------------------------------
		public VariablesNode()
		{
			VariablesCompare = 0;
            String = "Var";
			ConfigurationBuffer = new byte[NODE_LEN];
            Variables = new ArrayList();
		}
		//------------------------------------------------------------------------------------------------
       // sono editor
		public override bool CanHaveChildren()
		{
            // A single writeable variable makes the node refuse children; an empty list returns
            // true.
            foreach(PanelVariable v in Variables)
			{
				// allla KEY buttons
                if ((v.AccessRights == HMI.AccessRights.WRITEABLE))
					return false;
			}
            return true;
		}
		//------------------------------------------------------------------------------------------------
		public byte VariablesCompare
		{
			get
			{
				int o = 13;

				// Masking with 0x07 and shifting right by one reads bits 1 and 2 as a value from 0
				// to 3, discarding bit 0.
				return (byte)((ConfigurationBuffer[o] & 0x07) >> 1);
			}
			set
			{
				// Example: value 3 on a byte of 0xFF gives 0xF1 after clearing and then 0xF7,
				// which the getter reads back as (0xF7 & 0x07) >> 1 = 3. Bit 3 is cleared but
				// never set.
				int o = 13;
				// azzero i bit 3 2 e 1
				ConfigurationBuffer[o] = (byte)(ConfigurationBuffer[o] & ~0x0E);

				// set new value at bits 2 and 1
                ConfigurationBuffer[o] |= (byte)((value & 0x3) << 1);
			}
		}
		//-------------------------------------------------------------------------------------------------------
		//-------------------------------------------------------------------------------------------------------
		public override void SyncroAddress(BaseNode node, OperatorPanel panel)
		{
			// Only addressing fields are copied here, and only when the source node is flagged for
			// synchronization and both lists have the same length; otherwise nothing changes.
			if(node.Syncronize)
			{
				// sincronizzazione dei nodi
				VariablesNode newNode = node as VariablesNode;

                if (newNode.Variables.Count == Variables.Count)
				{
					for(int i = 0; i <  Variables.Count; i++)
					{
						PanelVariable myvar = Variables[i] as PanelVariable;
                        PanelVariable var = newNode.Variables[i] as PanelVariable;

						myvar.Address = var.Address;
						myvar.Bit = var.Bit;
						myvar.Code = var.Code;
						myvar.Len = var.Len;
						myvar.Type = var.Type;
					}
				}
			}
		}
		//-------------------------------------------------------------------------------------------------------
		public override void Syncro(BaseNode node, OperatorPanel panel)
		{
            // The base class syncs first. The variables are then matched by list position, not by
            // any key, so reordering either list pairs different variables.
            base.Syncro(node, panel);

			if(node.Syncronize)
			{
				// sincronizzazione dei nodi
				VariablesNode newNode = node as VariablesNode;

                // When the counts differ, the source node's list object itself is assigned, so
                // both nodes then share one ArrayList rather than holding separate copies.
                if (newNode.Variables.Count == Variables.Count)
				{
					for(int i = 0; i <  Variables.Count; i++)
					{
						// each varaible ///////////////////////////////////////////////////////
						PanelVariable myvar = Variables[i] as PanelVariable;
                        PanelVariable var = newNode.Variables[i] as PanelVariable;

						myvar.Type = var.Type;

						// Access rights, formulas, formats and ranges are each copied only when
						// the matching OperatorPanel flag is set; the fields between them are
						// copied unconditionally.
						if(panel.SyncroAccessRights)
							myvar.AccessRights = var.AccessRights;

						myvar.Address = var.Address;
						myvar.Bit = var.Bit;
						myvar.Code = var.Code;
						myvar.Len = var.Len;
						myvar.ModifyByReset = var.ModifyByReset;
						myvar.Protocol = var.Protocol;
						myvar.CyclicMode = var.CyclicMode;
						myvar.EnterMode = var.EnterMode;
						myvar.IncDecValue = var.IncDecValue;		// sblocco
						// fine each variable //////////////////////////////////////////////////

						myvar.EUCode = var.EUCode;

						if(panel.SyncroFormulas)
							myvar.Formula = var.Formula;

						if(panel.SyncroFormats)
						{
							myvar.Digits = var.Digits;
							myvar.EU = var.EU;
							myvar.BinaryFormat = var.BinaryFormat;
							myvar.EnumStrings = var.EnumStrings;
							myvar.EnumMode = var.EnumMode;
							myvar.Base = var.Base;
							myvar.RightAlign = var.RightAlign;
						}

                        // devo vedere se effettivamente le len sono diverse.. in questo caso nn posso sincronizzare se non ho disponibili
                        // frecce destra e sinistra per spostare le variabili
                        if (panel.SyncroPositions && myvar.GetStandardEUDisplayString(myvar.Type).Length == var.GetStandardEUDisplayString(var.Type).Length)
                            myvar.StartData = var.StartData;

						if(panel.SyncroRanges)
						{
							myvar.MinValue = var.MinValue;
							myvar.MaxValue = var.MaxValue;
							myvar.ZeroText = var.ZeroText;
							myvar.OneText = var.OneText;
						}
					}
				}
				else
					Variables = newNode.Variables;
			}
		}
		//-------------------------------------------------------------------------------------------------------
		// questo controllo deve agire soto il primo nodo e calcolare anche tutti quali sotto, e cosi via ricorsivamente...
		public override void CalcCheckSum()
		{
			base.CalcCheckSum();

			int checksum = 0;

			// The loop sums every record byte from offset 18 to 18 + count * 11 - 1 and stores the
			// sum least significant byte first, dropping anything above 16 bits: a sum of 300
			// stores 0x2C in byte 16 and 0x01 in byte 17.
			for(int i = 18; i < 18 + Variables.Count * VARIABLE_LEN; i++)
			{
				checksum += ConfigurationBuffer[i];
			}

			ConfigurationBuffer[16] = (byte)checksum;
			ConfigurationBuffer[17] = (byte)(checksum >> 8);
		}
		//-------------------------------------------------------------------------------------------------------
		public override void CreateBuffer(PanelCompiler compiler)
		{
			base.CreateBuffer(compiler);
			ConfigurationBuffer[12] = (byte)Variables.Count;

			int n = 0;
			// per ogni variabile
			foreach(PanelVariable var in Variables)
			{
				// The record index n follows list order. The mask is 1 shifted by the bit number,
				// and the length comes from Pin.TypeLen indexed by the variable type.
				SetVariable(n, var.Type,
							   var.Protocol,
							   var.Code,
							   var.Address,
							   Pin.TypeLen[(int)var.Type],
							   1 << var.Bit,
							   compiler.GetEU(var.EUCode),
							   var.AccessRights,
							   var.StartData,
							   0,
							   var.EnterMode
							);

				n++;
			}

			// The checksum runs last so it covers the records just written.
			CalcCheckSum();
		}
		//-------------------------------------------------------------------------------------------------------
		public void SetVariable(int n,
								Pin.Types type,
								OperatorPanel.Protocols protocol,
							int code, int address, int len, int mask, PanelEU eu, HMI.AccessRights access, int displayposition, int extradata, bool entermode)
		{
			byte[] bytes;

            // Record layout: byte 0 code, bytes 1-3 address, byte 4 length or bit mask, byte 5
            // display position, byte 6 EU text length, byte 7 EU code, byte 8 flags, bytes 9-10
            // zero.
            int o = 18 + n * VARIABLE_LEN;

			// code
			ConfigurationBuffer[o + 0] = (byte)code;
			
			// address
			bytes = BitConverter.GetBytes(address & 0x00FFFFFF);
			// Only the low 24 bits of the address are kept, in BitConverter's byte order, which
			// puts the least significant byte first on little-endian machines.
			ConfigurationBuffer[o + 1] = bytes[0];
			ConfigurationBuffer[o + 2] = bytes[1];
			ConfigurationBuffer[o + 3] = bytes[2];

			// len o mask
			if(type == Pin.Types.BIT)
			{
				ConfigurationBuffer[o + 8] = 8;	// bit address = 8
				ConfigurationBuffer[o + 4] = (byte)mask;	// uso come mask..
			}
			else if(type == Pin.Types.VIRTUAL_TEXT)
			{
				ConfigurationBuffer[o + 8] = 0;	// bit address = 0
				ConfigurationBuffer[o + 4] = (byte)len;		// len
			}
			else
			{
				ConfigurationBuffer[o + 8] = 0;	// bit address = 0
				ConfigurationBuffer[o + 4] = (byte)len;		// len
			}

			// start data on 6 bits
			ConfigurationBuffer[o + 5] = (byte)(displayposition & 0x3F);

			// extradata
			ConfigurationBuffer[o + 9] = 0;
			ConfigurationBuffer[o + 10] = 0;


			ConfigurationBuffer[o + 6] = (byte)eu.GetStandardDisplayString().Length;
			ConfigurationBuffer[o + 7] = (byte)(eu.UniqueCode);

			// access rights
			if(access == HMI.AccessRights.WRITEABLE)
				ConfigurationBuffer[o + 8] |= 0x10;	// questa variabile è writeable

            // Byte 8 collects flags by OR: 0x08 for BIT types, 0x10 for writeable, 0x01 or 0x02
            // for the protocol, and 0x40 when entermode is false. A writeable MODBUS bit without
            // enter mode gives 0x08 | 0x10 | 0x02 | 0x40 = 0x5A.
            if (protocol == OperatorPanel.Protocols.MODULO)
                ConfigurationBuffer[o + 8] |= 0x01;     // variabile di tipo MODULO
            else if (protocol == OperatorPanel.Protocols.EZ80)
                ConfigurationBuffer[o + 8] |= 0x00;     // variabile di tipo EZ80
            else if (protocol == OperatorPanel.Protocols.MODBUS)
                ConfigurationBuffer[o + 8] |= 0x02;     // variabile di tipo Modbus

            ConfigurationBuffer[o + 8] |= (byte)((entermode) ? ((0x00)) : ((0x40)));     // if enter advance next or prev otherwise ENT_CYCLICABLE!!
		}
		//------------------------------------------------------------------------------------------------
		public override string DisplayStringFilled()
		{
			StringBuilder builder = new StringBuilder();
			DisplayStringPadded();

			// i am assuming variables are already sorted
			builder.Append(DisplayStringPadded());

			// Variables with StartData -1 are not drawn. Each other variable overwrites the padded
			// text from StartData onward, and later variables overwrite earlier ones where they
			// overlap.
			foreach(PanelVariable var in Variables)
			{
				if(var.StartData != -1)
				{
					string varstr = var.GetStandardEUDisplayString(var.Type);

					// A variable is skipped if its text would run past the end: with a
					// 16-character line, StartData 12 and a 5-character string, 12 + 5 - 1 = 16 is
					// not below 16.
					if(var.StartData + varstr.Length - 1 < builder.Length)
					{
						for(int i = 0; i < varstr.Length; i++)
						{
							builder[var.StartData + i] = varstr[i];
						}
					}
				}
			}

			return builder.ToString();
		}

		//-------------------------------------------------------------------------------------------------------
		public override object Clone()
		{
			MemoryStream ms = new MemoryStream();

			BinarySerializer s = new BinarySerializer();
			s.Serialize(ms, this);

			ms.Position = 0;
			VariablesNode node = (VariablesNode)s.Deserialize(ms);
			LinkParent(node);

            // Unlike the other node clones, this copy has its ID reset to 0 before it is returned.
            node.ID = 0;
			ms.Close();

			return node;
		}
	}
}
