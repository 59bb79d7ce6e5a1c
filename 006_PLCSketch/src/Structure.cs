/*
 * Describes a data structure as a raw byte Buffer plus a list of Field entries, each carrying a
 * type code and default bytes. The int indexer reads and writes Buffer directly. The string
 * indexer finds a field by name and gets or sets its typed default through Field.DefaultValue,
 * which converts between a boxed value and the Default bytes sized by Type. Type must be set
 * before DefaultValue, because the setter copies only as many bytes as Default already holds.
 */
using System;
using System.Collections;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Descripcion de Estructuras de Datos (Vacias por omision)
	/// </summary>
	public class Structure
	{
		[BinSerializable(1)] public int Address;
		[BinSerializable(2)] public int Reference;
		[BinSerializable(3)] public byte[] Buffer;
		[BinSerializable(4)] public ArrayList FieldsArray;

		public Structure()
		{
			Buffer = new byte[0];
			FieldsArray = new ArrayList(4);
		}

		public byte this[int index]
		{
			// Writes past the end are ignored, while reads past the end throw as for any array.
			set 
			{
				if (index < Buffer.Length)
					Buffer[index] = value;
			}
			get {return Buffer[index];}
		}

		/// <summary>
		/// Returns the position of the first field with that name, or -1 when none matches.
		/// </summary>
		private int Index(string field)
		{
			int i = 0;
			foreach (Field f in FieldsArray)
			{
				if (f.Name == field)
					break;
				i++;
			}
			if (i < FieldsArray.Count)
				return i;
			else
				return -1;
		}

		/// <summary>
		/// An unknown name reads as boxed int 0, not null, and writes to an unknown name are
		/// ignored.
		/// </summary>
		public object this[string field]
		{
			set 
			{
				int i = Index(field);
				if (i >= 0)
					((Field)FieldsArray[i]).DefaultValue = value;
			}
			get 
			{
				int i = Index(field);
				if (i >= 0)
					return ((Field)FieldsArray[i]).DefaultValue;
				else
					return 0;
			}
		}

		public int Length
		{
			get {return Buffer.Length;}
		}
	}

	/// <summary>
	/// Descripcion de campo de una estructura
	/// </summary>
	public class Field
	{
		#region Miembros internos
		// Tipos de campo
		private int m_type;
		#endregion

		#region Propiedades
		[BinSerializable(1)] public string Name;
		[BinSerializable(1)] public int Offset;
		[BinSerializable(2)] public byte Mask;
		[BinSerializable(3)] public string Remark;
		[BinSerializable(4)] public byte[] Default;
		/// <summary>
		/// Sizes Default by type code: 0 to 2 take one byte, 3 to 4 two, 5 to 6 three, and 7 to 8
		/// four. Any other code keeps the previous Default.
		/// </summary>
		[BinSerializable(5)] public int Type
		{
			set
			{
				m_type = value;
				switch (m_type)
				{
					case 0:
						Default = new byte[1];
						break;
					case 1:
						Default = new byte[1];
						break;
					case 2:
						Default = new byte[1];
						break;
					case 4:
						Default = new byte[2];
						break;
					case 3:
						Default = new byte[2];
						break;
					case 6:
						Default = new byte[3];
						break;
					case 5:
						Default = new byte[3];
						break;
					case 7:
						Default = new byte[4];
						break;
					case 8:
						Default = new byte[4];
						break;
				}
			}
			get {return m_type;}
		}

		public object DefaultValue
		{
			// Each cast unboxes and so needs the exact boxed type; for example, type 3 needs a
			// short and throws for an int. Only the first Default.Length bytes are copied, so
			// types 5 and 6 keep the low three bytes of a four-byte value on little-endian hosts.
			set
			{
				byte[] buf = new byte[0];
				switch (m_type)
				{
					case 0:
						buf = new byte[1];
						buf[0] = (bool)value ? (byte)1 : (byte)0;
						break;
					case 1:
						buf = BitConverter.GetBytes((byte)value);
						break;
					case 2:
						buf = BitConverter.GetBytes((byte)value);
						break;
					case 3:
						buf = BitConverter.GetBytes((short)value);
						break;
					case 4:
						buf = BitConverter.GetBytes((ushort)value);
						break;
					case 5:
						buf = BitConverter.GetBytes((Int32)value);
						break;
					case 6:
						buf = BitConverter.GetBytes((UInt32)value);
						break;
					case 7:
						buf = BitConverter.GetBytes((int)value);
						break;
					case 8:
						buf = BitConverter.GetBytes((uint)value);
						break;
				}
				Array.Copy(buf, 0, Default, 0, Default.Length);
			}
			get
			{
				switch (m_type)
				{
					case 0:
						return Default[0] == 0 ? false : true;
					case 1:
						return Default[0];
					case 2:
						return (sbyte)Default[0];
					case 3:
						return BitConverter.ToInt16(Default, 0);
					case 4:
						return BitConverter.ToUInt16(Default, 0);
					case 5:
						// Type 5 sign-extends 24 bits from the top bit of the third byte: FF FF FF
						// gives -1, and 00 00 80 gives -8388608. Type 6 zero-extends instead.
						return BitConverter.ToInt32(new byte[] {Default[0], Default[1], Default[2], (byte)((Default[2] & 0x80) != 0 ? 0xFF : 0)}, 0);
					case 6:
						return BitConverter.ToUInt32(new byte[] {Default[0], Default[1], Default[2], 0}, 0);
					case 7:
						return BitConverter.ToInt32(Default, 0);
					case 8:
						return BitConverter.ToUInt32(Default, 0);
					default:
						return null;
				}
			}
		}
		#endregion

		#region Metodos
		public Field()
		{
			Default = new byte[0];
		}
		#endregion
	}
}
