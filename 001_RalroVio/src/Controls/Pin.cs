/*
 * Models one typed connection point of a block: its place on the block's 18-pixel grid, its
 * direction, its data kind, its allocated address, and the scaling and texts used when its value
 * is shown. Types keeps the base kind in the low four bits, which index the sixteen-entry tables
 * TypeLen, MinValues, MaxValues, TypeColors, VariantTypes and SystemTypes, with 0x40 as the array
 * flag and higher bits marking extra kinds. A foreach over a Pin goes through PinEnumerator, which
 * lists the pins at the other end of its connection, and GetSequenceBlocks uses that walk to
 * collect the blocks an output drives. PinEnumerator2 walks the same neighbours one level deep
 * without building a list.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Collections;
using System.Runtime.InteropServices;
using LorleLor.Serialization;


namespace RalroVio.Controls
{
	/// <summary>
	/// Takes a snapshot, at construction, of the pins reached from a connected pin. Later changes
	/// to the connection are not seen, and Reset only rewinds the index. An unconnected pin gives
	/// an empty walk.
	/// </summary>
	public class PinEnumerator : IEnumerator 
	{
		Pin        m_pin; 
		ArrayList  m_pins;
		int        m_index; 

		public PinEnumerator(Pin pin) 
		{ 
			m_pin = pin; 
			m_pins = new ArrayList();
			if (m_pin.Connected == true)
				FillArrayList(m_pin); 
			Reset(); 
		} 
  
		/// <summary>
		/// An output adds its connection's EndPin and then, through the Connection overload, the
		/// EndPin of every branch at any depth. An input adds only its connection's StartPin, and
		/// nothing when that is null. pin.Connection is dereferenced, so a pin marked Connected
		/// needs a Connection.
		/// </summary>
		private void FillArrayList(Pin pin)
		{
			// Se è un pin di output
			if (pin.Output == true)
			{
				// Riempi array con pin rilevato
				m_pins.Add(pin.Connection.EndPin);
				// Controlla tutti i pin di output di questa connessione
				for (int i=0; i < pin.Connection.Connections.Count; i++)
				{
					// Ottieni pin connessi
					FillArrayList((Connection)pin.Connection.Connections[i]);
				}
			}
			else // pin di input
			{
				// Riempi array con pin di output
				if (pin.Connection.StartPin != null)
					m_pins.Add(pin.Connection.StartPin);
			}
		}

		/// <summary>
		/// Depth first: a connection with branches B1 and B2, where B1 has a branch C, yields its
		/// own end pin, then those of B1, C and B2.
		/// </summary>
		private void FillArrayList(Connection connection)
		{
			// Riempi array con pin rilevato
			m_pins.Add(connection.EndPin);
			// Controlla tutti i pin di output di questa connessione
			for (int i=0; i < connection.Connections.Count; i++)
			{
				// Ottieni pin connessi
				FillArrayList((Connection)connection.Connections[i]);
			}
		}

		/// <summary>
		/// At -1 the cursor sits before the first pin, so MoveNext must run before Current. Reading
		/// Current at -1 or past the end throws from the ArrayList indexer.
		/// </summary>
		public void Reset() 
		{ 
			m_index = -1;
		} 
 
		public object Current
		{ 
			get
			{ 
				return m_pins[m_index]; 
			} 
		} 
  
		public bool MoveNext() 
		{ 
			m_index++; 
			if (m_index >= m_pins.Count) 
				return false; 
			else 
				return true; 
		} 
 
	} 

	/// <summary>
	/// An input yields Connection.FindStartPin once. An output yields Connection.EndPin and then
	/// the EndPin of each direct branch in Connections, without going deeper. An unconnected pin
	/// yields nothing.
	/// </summary>
	public class PinEnumerator2 : IEnumerator 
	{
		Pin        m_pin; 
		int        m_index; 

		public PinEnumerator2(Pin pin) 
		{ 
			m_pin = pin; 
			Reset(); 
		} 
  
		public void Reset() 
		{ 
			m_index = -1;
		} 
 
		/// <summary>
		/// Index 0 maps to the connection's own end and index k to branch k-1. With two branches,
		/// indexes 0, 1 and 2 give EndPin, Connections[0].EndPin and Connections[1].EndPin.
		/// </summary>
		public object Current
		{ 
			get
			{ 
				// Se è collegato
				if (m_pin.Connected == true)
				{
					// Se è un pin di input
					if (m_pin.Output == false)
					{
						// Rileva pin di output della connessione
						return m_pin.Connection.FindStartPin;
					}
					else // pin di output
					{
						// Se è il primo elemento restituisci la fine della connessione
						if (m_index == 0)
							return m_pin.Connection.EndPin;
						else // altrimenti restituisci la prossima connessione ad esso collegato
							return ((Connection)m_pin.Connection.Connections[m_index-1]).EndPin;
					}
				}
				else // non connesso
					return null;
			} 
		} 
  
		/// <summary>
		/// An input allows only index 0. An output allows 0 through Connections.Count, one step
		/// more than it has branches.
		/// </summary>
		public bool MoveNext() 
		{ 
			// Se è collegato
			if (m_pin.Connected)
			{
				// Tratta pin di input
				if (!m_pin.Output)
				{
					m_index++; 
					if (m_index > 0) 
						return false; 
					else 
						return true; 
				}
		
				// Tratta pin di output
				m_index++; 
				if (m_index == 0) 
					return true;
				else if (m_index > m_pin.Connection.Connections.Count) 
					return false; 
				else 
					return true; 
			} 
			else
				return false;
		} 
	} 

	public class Pin : IEnumerable
	{
		/// <summary>
		/// NEGATE and EDGE are separate bits, so a shape can carry both (0x06). NORMAL is 0 and so
		/// tests as having no flag.
		/// </summary>
		[Flags()]
		public enum PinType
		{
			NORMAL =0, NEGATE =0x02, EDGE=0x04,
			// The names the block library gives the same three drawings.
			ANALOG=NORMAL, ANALOG_OUTPUT=NORMAL, BasicPin=NORMAL, Cross=NORMAL, Default=NORMAL, Digital=NORMAL,
			DigitalPin=NORMAL, DUMMY=NORMAL, FIELD=NORMAL, In_Normal=NORMAL, INPUT=NORMAL, Input=NORMAL, Input_W=NORMAL,
			InputByte=NORMAL, InstructionIn=NORMAL, LEFT=NORMAL, LINE=NORMAL, LowBit=NORMAL, NHInput=NORMAL, NONE=NORMAL,
			Normal=NORMAL, NORMAL_PIN=NORMAL, NOT_USED_IN_INPUTS=NORMAL, OUT=NORMAL, Out_Normal=NORMAL, Output=NORMAL,
			OutputByte=NORMAL, OUTUT=NORMAL, OVAL=NORMAL, Parametrizable=NORMAL, PIN=NORMAL, Pin=NORMAL,
			PIN_TYPE_RECTANGLE=NORMAL, Simple=NORMAL, Standard=NORMAL, Variable=NORMAL, VERTICAL=NORMAL, YPOS=NORMAL,
			AND=NEGATE, BACKLASH=NEGATE, Bubble=NEGATE, ClosedCircle=NEGATE, In_Not=NEGATE, INOtted=NEGATE, LINE_NOT=NEGATE,
			LowBitHigh=NEGATE, Negate=NEGATE, NEGATE_IN=NEGATE, Negated=NEGATE, NEGATED=NEGATE, NEGATIVE=NEGATE,
			Negative=NEGATE, NOI=NEGATE, NotConnected=NEGATE, OINPUT=NEGATE, ON=NEGATE, Out_Not=NEGATE,
			BigArrow=EDGE, CLOCK=EDGE, ClockPin=EDGE, ECLK=EDGE, ND=EDGE, NEG_LOGIC=EDGE, NINPUT=EDGE, ON_OFF=EDGE,
			Out_Clock=EDGE, RisingEdge=EDGE, SILK=EDGE, THInput=EDGE, Triangle=EDGE
		}

        /// <summary>
        /// Side works these out from Row and Column, and a Center pin gets an empty Rectangle.
        /// </summary>
        internal enum Sides  { Top, Left, Right, Bottom, Center};
		private bool	m_hide;
        /// <summary>
        /// Not serialized. Side and Rectangle read its Columns, Rows and Location, and ByteLen
        /// reads its structure sizes, so these need it set; StructureName2 checks it for null.
        /// </summary>
        public Block Parent;
		[BinSerializable(0)]
		public string Text;
		[BinSerializable(1)]
		public int Row;
        [BinSerializable(2)]
        public int Column;
        /// <summary>
        /// For a scalar kind, the Type setter sets Len to the kind's byte size. For an array kind
        /// it is left alone, and ByteLen reads it as the element count. ResetAddress sets it to 0.
        /// </summary>
        [BinSerializable(4)]
        public int Len;
        [BinSerializable(5)]
        public PinType Shape;
        [BinSerializable(6)]
        public bool Output;
        /// <summary>
        /// Diagram.GetNewPinID hands out the smallest value no pin in the diagram holds.
        /// </summary>
        [BinSerializable(7)]
        public int ID;
        /// <summary>
        /// When true, ResetAddress, and so ResetPin, keep Address, AbsoluteAddress, Allocated and
        /// Len as they are.
        /// </summary>
        [BinSerializable(8)]
        public bool	FixAllocation;
        [BinSerializable(9)]
        public bool Allocated;
        [BinSerializable(10)]
        public string Address;
        [BinSerializable(11)]
        public int AbsoluteAddress;
        public int EndIndexArray;
        public int StartIndexArray;
        public int NewEndIndexArray;
        public int NewStartIndexArray;
        public int ElementLenArray;
        [BinSerializable(13)]
        public byte Bit;
        /// <summary>
        /// The full constructor sets it true for inputs and false for outputs. The default
        /// constructor sets it true.
        /// </summary>
        [BinSerializable(14)]
        public bool HaveToConnect;
        public bool Trunc;

		public bool DebugSelected;
		// Indicazioni File CFG
		[BinSerializable(20)]
        public string EU;
		[BinSerializable(21)]
        public string Formula;
        [BinSerializable(22)]
        public string InvFormula;
		[BinSerializable(23)]
        public ushort Digits;
        [BinSerializable(24)]
		public double Deadband;
        [BinSerializable(25)]
		public double MinValue;
        [BinSerializable(26)]
		public double MaxValue;
        [BinSerializable(27)]
        public string ZeroText;
        [BinSerializable(28)]
        public string OneText;
        [BinSerializable(0x1e)]
        public bool Hide
        {
            get{ return this.m_hide; }
            set{ this.m_hide = value; }
        }

		// Uso interno durante la deserializzazione
		public int OldID;

		public bool Error;

		/// <summary>
		/// Reached through Type so that setting the kind also sets Len and the value range. A
		/// default-constructed pin never calls that setter, so it keeps BOOL (0) with Len 0 and a
		/// range of 0 to 0.
		/// </summary>
		private Types m_type;

		/// <summary>
		/// Treats the signed and unsigned kinds of one width as the same, from BYTE and SIGNED_BYTE
		/// up to LONG and UNSIGNED_LONG; any other pair must be equal. Only exact scalar values
		/// reach the case labels, so BYTE|ARRAY against SIGNED_BYTE|ARRAY falls to the equality
		/// test and gives false, as does BOOL against BYTE.
		/// </summary>
		public static bool TypeIsEquivalent(Types type1, Types type2)
		{
			switch (type1)
			{
				case Types.BYTE:
				case Types.SIGNED_BYTE:
					if (type2 == Types.BYTE || type2 == Types.SIGNED_BYTE)
						return true;
					break;
				case Types.SHORT:
				case Types.UNSIGNED_SHORT:
					if (type2 == Types.SHORT || type2 == Types.UNSIGNED_SHORT)
						return true;
					break;
				case Types.INT:
				case Types.UNSIGNED_INT:
					if (type2 == Types.INT || type2 == Types.UNSIGNED_INT)
						return true;
					break;
				case Types.LONG:
				case Types.UNSIGNED_LONG:
					if (type2 == Types.LONG || type2 == Types.UNSIGNED_LONG)
						return true;
					break;
			}
			if (type1 == type2)
				return true;
			return false;
		}

		[BinSerializable(3)]
		public Types Type
		{
			get{ return m_type; }
			// Setting INT stores 5, sets Len to 3 and sets the range to -8388608..8388607. Setting
			// SHORT|ARRAY keeps Len as the element count but still takes SHORT's range. A MinValue
			// or MaxValue set earlier is overwritten.
			set
			{ 
				m_type = value;
				// Masking with 0x0F maps an extra kind to its base row: LINT (0x107) has no array
				// bit and gets Len 4 and the range from the LONG entries.
				if ((value & Types.ARRAY) == 0)
					Len = TypeLen[(int)value & 0x0F]; 
				if (((int)value & 0x0F) < MinValues.Length)
				{
					// Range dopo il cambiamento
					MinValue = MinValues[(int)value & 0xF];
					MaxValue = MaxValues[(int)value & 0xF];
				}
			}
		}

		// Contatore parola
		public int ByteLen
		{
			// Gives the bytes the pin occupies. A structure array is Len times the parent block's
			// structure size, a structure is one such size, a scalar is its table size, and any
			// other array is Len times that size. SHORT|ARRAY with Len 10 gives 20, and STRING
			// gives 0 because its table size is 0.
			get
			{
				// Only exactly STRUCTURE|ARRAY takes this branch. STRUCTURE is 0x0F, so the next
				// test matches any kind whose low nibble is all ones.
				if (m_type == (Pin.Types.ARRAY | Pin.Types.STRUCTURE))
					return Len * Parent.GetStructureLen(StructureName);
				else
					if ((m_type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
					return Parent.GetStructureLen(StructureName);
				else
					if ((m_type & Pin.Types.STRUCTURE) != Pin.Types.STRUCTURE)
					if ((m_type & Pin.Types.ARRAY) == 0)
					return TypeLen[(int)m_type & 0x0F];				// Variabile singola
				else
					return Len * TypeLen[(int)m_type & 0x0F];		// Array
				return 0;
			}
		}

		/// <summary>
		/// Static form of ByteLen for a kind not held on a pin, with the element count and block
		/// passed in; block is read only for structure kinds. The tests run in another order, so a
		/// structure kind with the array flag plus higher bits matches none of them and gives 0.
		/// </summary>
		static public int GetByteLen(Types type, int arraylen, Block block, string structurename) 
		{
			if ((type & Types.STRUCTURE) == Types.STRUCTURE && (type & Types.ARRAY) == 0)
				return block.GetStructureLen(structurename);

			if (type == (Pin.Types.ARRAY | Pin.Types.STRUCTURE))
				return arraylen * block.GetStructureLen(structurename);

			if ((type & Types.STRUCTURE) != Types.STRUCTURE)
				if ((type & Types.ARRAY) == 0)
				return TypeLen[(int)type & 0x0F];				// Variabile semplice
			else
				return arraylen * TypeLen[(int)type & 0x0F];	// Array
			return 0;
		}


		/// <summary>
		/// Shares the Formula field: a structure pin keeps its structure name where other pins keep
		/// their scaling formula, and setting either one changes the other.
		/// </summary>
		public string StructureName
		{
			get{ return Formula; }
			set{ Formula = value; }
		}

		/// <summary>
		/// Stores into the same field as StructureName, then calls Parent.ChangePinStructure with
		/// this pin when a parent is set.
		/// </summary>
		public string StructureName2
		{
			get{ return Formula; }
			set{ Formula = value; if (Parent != null) Parent.ChangePinStructure(this); }
		}

		/// <summary>
		/// Compares exact values, so arrays and extra kinds such as LINT give false. INT here is
		/// the signed 24-bit kind.
		/// </summary>
		static public bool IsSignedType(Types type)
		{
			if (type == Types.SIGNED_BYTE || type == Types.SHORT || type == Types.INT ||  type == Types.LONG)
				return true;
			return false;
		}

		/// <summary>
		/// True for the eight signed and unsigned integer kinds. BOOL, FLOAT, DOUBLE and every
		/// array kind give false.
		/// </summary>
		static public bool IsIntegerType(Types type)
		{
			if (type == Types.SIGNED_BYTE || type == Types.SHORT || type == Types.INT ||  type == Types.LONG)
				return true;
			if (type == Types.BYTE || type == Types.UNSIGNED_SHORT || type == Types.UNSIGNED_INT || type == Types.UNSIGNED_LONG)
				return true;
			return false;
		}

		static public bool IsArray(Types type)
		{
			return ((type & Types.ARRAY) == Types.ARRAY);
		}

		// Communicazione valore di debug
        private string m_valuetoshow;
		/// <summary>
		/// Both accessors hold FBD.Locker while they touch the field, so they are serialized with
		/// any other code that locks the same object. Only the default constructor sets it, to "-";
		/// the other constructors leave it null.
		/// </summary>
		public string ValueToShow
		{
			get
			{
				Monitor.Enter(FBD.Locker);
				string tmp = m_valuetoshow;
				Monitor.Exit(FBD.Locker);
				return tmp;
			}
			set
			{
				Monitor.Enter(FBD.Locker);
				m_valuetoshow = value;
				Monitor.Exit(FBD.Locker);
			}
		}

		/// <summary>
		/// Marks an address not yet allocated. Every constructor and ResetAddress put it in
		/// Address, and GetTextType shows it for an empty structure name.
		/// </summary>
		public const string EMPTY_ADDRESS = "?";

		public Rectangle		ValueToShowRect;

		/// <summary>
		/// Public backing field of Connected; writing it directly skips the setter that clears
		/// Connection.
		/// </summary>
		public bool m_connected;
        public Connection Connection;

		/// <summary>
		/// Indexed by the low four bits of a Types value, with one entry for each of the sixteen
		/// base kinds.
		/// </summary>
		public static System.Drawing.Color[] TypeColors = new System.Drawing.Color[] 
		{ 
			Color.LimeGreen,		// Bool
			Color.Red,				// Byte
			Color.FromArgb(196,0,0),// Signed Byte
            Color.DarkBlue,			// Short
			Color.Blue,				// Signed Short
			Color.CornflowerBlue,	// Int
			Color.MediumTurquoise,	// Unsigned Int
			Color.Brown,				// Long
			Color.SaddleBrown,				// Unsigned Long
			Color.Orange,			// Float
			Color.LightSalmon,				// Double
			Color.Violet,			// String
			Color.BlueViolet,			// DateTime
			Color.Purple,					// Pointer
			Color.Pink,						// Bool Pointer
			Color.Salmon						// Structure
		};

		/// <summary>
		/// Sixteen scalar names, then fifteen array names starting at index 16 for BYTE. Array
		/// kinds add 0x0F to their base kind, so SHORT|ARRAY (0x43) reads index 18, "Short Array",
		/// and STRUCTURE|ARRAY reads index 30.
		/// </summary>
		public static string[] TypeStrings = new string[]
		{
            "Bool (1 bit)", 
			"Byte (8 bit)", 
			"Signed Byte (8 bit)", 
			"Short (16 bit)", 
            "Unsigned Short (16 bit)", 
			"Integer (24 bit)", 
            "Unsigned Integer (24 bit)", 
			"Long (32 bit)",
			"Unsigned Long (32 bit)",
			"Float (32 bit)",
			"Double (64 bit)",
			"String",
			"DateTime",
			"Pointer",
			"Bool Pointer",
            "Structure",
			// Indici Tipo Array 
			"Byte Array", 
			"Signed Byte Array", 
            "Short Array", 
            "Unsigned Short Array", 
			"Int Array", 
            "Unsigned Int Array", 
			"Long Array",
			"Unsigned Long Array",
			"Float Array",
			"Double Array",
			"",
			"DateTime",
			"",
			"",
            "Structure Array"
		};

		/// <summary>
		/// Byte size of one value of each base kind. STRING and STRUCTURE have 0, and structures
		/// take their size from the block instead. INT is three bytes, which matches the 24-bit
		/// range in MinValues and MaxValues.
		/// </summary>
		public static int[] TypeLen = new int[]
		{
			1,	//	Bool
			1,	//	Byte
			1,	//	Signed Byte
			2,	//	Short
            2,  //  Unsigned Short
			3,	//	Int
            3,  //  Unsigned Int
			4,	//	Long
			4,	//	Unsigned Long
			4,	//	Float
			8,	//	Double
			0,	//	String
			6,  //  DateTime
			3,	//	Pointer
			4,	// Bool Pointer
			0	// Structure
		};

		/// <summary>
		/// Lower bounds that the Type setter copies into MinValue. INT's entry is -0x7FFFFF-1,
		/// which is -8388608, the 24-bit minimum.
		/// </summary>
		public static double[] MinValues = new double[]
		{
            0,                                // Bool
            0,                                // Byte
			-128,                               // Signed Byte
			-32768,                               // Short
            0,                                // Unsigned Short
			-(double)0x7FFFFF-1,                //	Int
            0,                                //	Unsigned Int
			-2147483647 - 1,					// Long
            0,                                // Unsigned Long
			-3.4028234663852886E38,						// Float
			-1.7976931348623157E308,					// Double
            0,                                //	String
			0,								// DateTime
			0,								// Pointer
			0,								// Bool Pointer unsigned int
            0,                                // Structure
        };

		/// <summary>
		/// Upper bounds for MaxValue, in the same order as MinValues. String, date, bool pointer
		/// and structure get 0.
		/// </summary>
		public static double[] MaxValues = new double[]
		{
            1,                                 // Bool
            0xFF,                                // Byte
			0x7F,                               // SignedByte
			0x7FFF,								// Short
			0xFFFF,								// Unsigned Short
			0x7FFFFF,							// Int
			0xFFFFFF,							// Unsigned Int
			2147483647,						// Long
			4294967295, 						// Unsigned Long
			3.4028234663852886E38,							// Float
			1.7976931348623157E308,						// Double
            0,                                //	String
			0,									// DateTime
            0xFFFFFFFF,							// Pointer
            0,								// Bool Pointer, unsigned int
            0,                                // Structure
		};

		/// <summary>
		/// COM variant type for each base kind. The 24-bit INT and the 32-bit LONG both map to
		/// VT_I4, and their unsigned kinds to VT_UI4. Pointers and structures map to VT_VARIANT.
		/// </summary>
		public static VarEnum[] VariantTypes = new VarEnum[]
		{
			VarEnum.VT_BOOL,
			VarEnum.VT_UI1,
			VarEnum.VT_I1,
			VarEnum.VT_I2,
			VarEnum.VT_UI2,
			VarEnum.VT_I4,
			VarEnum.VT_UI4,
			VarEnum.VT_I4,
			VarEnum.VT_UI4,
			VarEnum.VT_R4,
			VarEnum.VT_R8,
			VarEnum.VT_BSTR,
			VarEnum.VT_DATE,
			VarEnum.VT_VARIANT,
			VarEnum.VT_VARIANT,
            VarEnum.VT_VARIANT
		};

		/// <summary>
		/// .NET type for each base kind, resolved by name when the class is initialized. INT and
		/// LONG both become Int32, and pointers and structures become Object. GetTypeName reads
		/// FullName from here.
		/// </summary>
		public static System.Type[] SystemTypes = new System.Type[]
		{
			System.Type.GetType("System.Boolean"),
			System.Type.GetType("System.Byte"),
			System.Type.GetType("System.SByte"),
			System.Type.GetType("System.Int16"),
			System.Type.GetType("System.UInt16"),
			System.Type.GetType("System.Int32"),
			System.Type.GetType("System.UInt32"),
			System.Type.GetType("System.Int32"),
			System.Type.GetType("System.UInt32"),
			System.Type.GetType("System.Single"),
			System.Type.GetType("System.Double"),
			System.Type.GetType("System.String"),
			System.Type.GetType("System.DateTime"),
			System.Type.GetType("System.Object"),
			System.Type.GetType("System.Object"),
			System.Type.GetType("System.Object")
		};

		/// <summary>
		/// Array kinds read the second half of TypeStrings. FLOAT (9) gives "Float (32 bit)", and
		/// FLOAT|ARRAY reads index 24, "Float Array".
		/// </summary>
		public static string GetTextType(Types type)
		{
			string str;
			if ((type & Types.ARRAY) == 0)
				str = TypeStrings[(int)type & 0x0F];
			else
				str = TypeStrings[((int)type & 0x0F) + 0x0F];
			return str;
		}

		/// <summary>
		/// The first name Types declares for the value (BOOL, SHORT, UNSIGNED_LONG, ...): ToString may
		/// give any of the other names that share it.
		/// </summary>
		public static string TypeName(Types type)
		{
			// Falls back to ToString only when no declared name has this value, for example a
			// value with unused high bits set.
			foreach (System.Reflection.FieldInfo f in typeof(Types).GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static))
				if ((Types)f.GetValue(null) == type) return f.Name;
			return type.ToString();
		}

		/// <summary>
		/// Unlike the Types overload, any kind whose low nibble is STRUCTURE is labelled from the
		/// scalar half with the structure name in brackets, or "?" when the name is empty. A
		/// STRUCTURE pin named Valve gives "Structure(Valve)", and STRUCTURE|ARRAY gives the same
		/// text rather than "Structure Array".
		/// </summary>
		public static string GetTextType(Pin pin)
		{
			string str;
            if ((pin.Type & Types.STRUCTURE) == Types.STRUCTURE)
				str = TypeStrings[(int)pin.Type & 0x0F] + 
					String.Format("({0})", pin.StructureName != "" ? pin.StructureName : EMPTY_ADDRESS);
			else if ((pin.Type & Types.ARRAY) == 0)
				str = TypeStrings[(int)pin.Type & 0x0F];
			else
				str = TypeStrings[((int)pin.Type & 0x0F) + 0x0F];

			return str;
		}

		/// <summary>
		/// Clearing it also drops the Connection reference. Setting it true leaves Connection to be
		/// assigned separately.
		/// </summary>
		[BinSerializable(50)]
		public bool Connected
		{
			get{ return m_connected; }
			set{ m_connected = value; if (!value) Connection = null; }
		}

		/// <summary>
		/// Column 999 always means the right side. Otherwise column 0 wins over row 0, and the last
		/// column wins over the last row. On a block with 3 columns and 2 rows, (row 0, column 0)
		/// is Left, (0, 1) is Top, (0, 2) is Right and (1, 1) is Bottom; with 3 rows, (1, 1) would
		/// be Center.
		/// </summary>
		internal Sides Side
		{
			get
			{
			    if (Column == 999)
                    return Sides.Right;
				if (Column == 0)
					return Sides.Left;
				if (Row == 0 && Column < Parent.Columns-1)
					return Sides.Top; 
				if (Column == Parent.Columns-1)
					return Sides.Right;
				if (Row == Parent.Rows-1  && Column < Parent.Columns-1)
					return Sides.Bottom;
				return Sides.Center;
			}
		}

		/// <summary>
		/// Each grid cell is 18 pixels, and the pin's 18 by 18 box lies just outside the block edge
		/// on its side. Column is first clamped to the last column, which is where Column 999
		/// lands. For a block at (100, 50) with 3 columns, a pin at row 1 and column 999 gets c = 2
		/// and the Right box (154, 68, 18, 18).
		/// </summary>
		public Rectangle Rectangle
		{
			get
			{
				int c = Column;
                if (c > Parent.Columns - 1)
                    c = Parent.Columns - 1;

				Rectangle r2;
				if (Side == Sides.Left) 
					r2 = new Rectangle(Parent.Location.X-18, Parent.Location.Y + Row * 18, 18, 18);
				else if (Side == Sides.Right)
					r2 = new Rectangle(Parent.Location.X + (c+1) * 18, Parent.Location.Y + Row * 18, 18, 18);
				else if (Side == Sides.Top) 
					r2 = new Rectangle(Parent.Location.X + c * 18, Parent.Location.Y-18, 18, 18);
				else if (Side == Sides.Bottom)
					r2 = new Rectangle(Parent.Location.X + c * 18, Parent.Location.Y + Parent.Rows * 18, 18, 18);
				else
					r2 = new Rectangle(0,0,0,0);
				return r2;
			}
		}

        /// <summary>
        /// The middle of the box edge farthest from the block; the example above gives (172, 77). A
        /// Center pin gives Point.Empty. CheckConnection moves wire ends onto this point.
        /// </summary>
        public Point PinLocation
        {
            get
            {
                Point pt = Point.Empty;
                Rectangle r = this.Rectangle;
                if (Side == Sides.Left)
                    pt = new Point(r.Left, r.Top + r.Height / 2);
                else if (Side == Sides.Right)
                    pt = new Point(r.Right, r.Top + r.Height / 2);
                else if (Side == Sides.Top)
                    pt = new Point(r.Left + r.Width / 2, r.Top);
                else if (Side == Sides.Bottom)
                    pt = new Point(r.Left + r.Width / 2, r.Bottom);
                return pt;
            }
        }

        /// <summary>
        /// The point 18 pixels back toward the block, which is the middle of the box edge that
        /// touches the block; the example above gives (154, 77).
        /// </summary>
        public Point PinEndLocation
        {
            get
            {
                Point pt = Point.Empty;
                Rectangle rTolerance = this.Rectangle;
                if (Side == Sides.Left)
                    pt = new Point(rTolerance.Left + 18, rTolerance.Top + rTolerance.Height / 2);
                else if (Side == Sides.Right)
                    pt = new Point(rTolerance.Right - 18, rTolerance.Top + rTolerance.Height / 2);
                else if (Side == Sides.Top)
                    pt = new Point(rTolerance.Left + rTolerance.Width / 2, rTolerance.Top+18);
                else if (Side == Sides.Bottom)
                    pt = new Point(rTolerance.Left + rTolerance.Width / 2, rTolerance.Bottom-18);
                return pt;
            }
        }

        /// <summary>
        /// HaveToConnect starts true here whatever the direction, because Output is still false.
        /// </summary>
        public Pin()
		{
			EU = "";
			Formula = "";
			InvFormula = "";
			Digits = 0;
			MinValue = 0;
			MaxValue = 0;
			Deadband = 0;
			OneText = "ON";
			ZeroText = "OFF";
			ValueToShowRect = Rectangle.Empty;
			ValueToShow = "-";
			Trunc = false;
			FixAllocation = false;
			HaveToConnect = true;
			Allocated = false;
			Hide = false;
            Address = EMPTY_ADDRESS;
			Connected = false;
		}

		public Pin(string text, Types type, bool output, int row, int column) : this(text, type, output, row, column, PinType.NORMAL)
		{
		}

		// Row and column left out: the first row, the first column.
		public Pin(string text, Types type, bool output, int row = 0) : this(text, type, output, row, 0, PinType.NORMAL)
		{
		}

		/// <summary>Number base a value is shown in (stored as the byte of the base).</summary>
		public enum Bases { DEC = 10, HEX = 16 }

		/// <summary>
		/// Type is assigned after MinValue and MaxValue are zeroed, so the kind's range comes from
		/// the setter, and so does Len for a scalar. An array kind leaves Len at 0 until it is set.
		/// HaveToConnect is true only for inputs.
		/// </summary>
		public Pin(string text, Types type, bool output, int row, int column, PinType shape) 
		{
			EU = "";
			Formula = "";
			InvFormula = "";
			Digits = 0;
			MinValue = 0;
			MaxValue = 0;
			Deadband = 0;
			OneText = "ON";
			ZeroText = "OFF";
			FixAllocation = false;
			Text = text;
			Row = row;
            Address = EMPTY_ADDRESS;
			Column = column;
			Shape = shape;
            Type = type;
			Output = output;
			HaveToConnect = !output;
        }

		// Resetta il pin
		public void ResetPin()
		{
			// Setting Connected to false also drops Connection before the address is cleared.
			Connected = false;
			ResetAddress();
		}

		// Resetta l'indirizzo se non è fisso
		public void ResetAddress()
		{
			// A fixed allocation keeps its address and Len. Otherwise Len goes to 0 too, so a
			// scalar loses its size until Type is set again, and an array loses its element count.
			if (FixAllocation == false)
			{
				Address = EMPTY_ADDRESS;
				AbsoluteAddress = 0;
				Allocated = false;
				Len = 0; 
			}
		}

		// Rileva blocchi pilota o seguiti per questo pin
		public void GetSequenceBlocks(ref ArrayList sequence)
		{
			// Acts only for a connected output. The first loop walks the pins this output reaches,
			// as PinEnumerator lists them, and places each one's block in sequence. When this
			// pin's own block is not listed, a block already there is moved to the end, and an
			// unlisted block is appended.
			if (Connected && Output)
			{
				// Rileva i blocchi a valle
				foreach (Pin inpin in this)
				{
					Block subBlock = inpin.Parent;

					// Rimuovi il blocco precedente nella sequenza
					int index =  sequence.IndexOf(Parent); 

					// Rileva l'indice del blocco seguente
					int index2 = sequence.IndexOf(subBlock); 
	  
					// Se il blocco corrente è disponibile
					if (index >= 0 && index2 >= 0)
					{
						sequence.RemoveAt(index);
						// Aggiungi in testa in modo da bloccare il blocco iniziale finchè non sono indipendenti i successivi
						sequence.Insert(index2, this);
					}
					else // Blocco a valle disponibile
						if (index2 >= 0)
					{
						sequence.RemoveAt(index2);
						sequence.Add(subBlock);
					}

					// Rileva i blocchi seguenti ricorsivamente
					if (index2 == -1)
						sequence.Add(subBlock);
				}
				// For each block just reached, calls GetSequenceBlocks on its output pins, but
				// only when that block is not in sequence.
				foreach (Pin inpin in this)
				{
					Block block = inpin.Parent;
					int index =  sequence.IndexOf(block);
					foreach (Pin pin in block.Pins)
					{
						// Se il pin è seguente
						if (pin.Output == true && index == -1)
						{
							// In modo da rilevare i blocchi a monte
							pin.GetSequenceBlocks(ref sequence);
						}
					}
				}
	      
			}
		}

		// Restituisce il tipo testuale
		public static string GetTypeName(Types type)
		{
			// SHORT gives "System.Int16", and SHORT|ARRAY gives "System.Int16[]".
			if ((type & Types.ARRAY) == 0)
				return SystemTypes[(int)type & 0x0F].FullName;
			else if ((type & Types.ARRAY) == Types.ARRAY)
				return SystemTypes[(int)type & 0x0F].FullName + "[]";
			else
				return "";
		}

		// Restituisce la lunghezza
		public static int GetTypeLen(Types type)
		{
			// Returns one element's size whether or not the kind is an array, with no element
			// count applied, unlike ByteLen. INT|ARRAY gives 3.
			if ((type & Types.ARRAY) == 0)
				return TypeLen[(int)type & 0x0F];
			else if ((type & Types.ARRAY) == Types.ARRAY)
				return TypeLen[(int)type & 0x0F];
			else
				return 1;
		}

		/// <summary>
		/// Lets foreach (Pin p in pin) walk the pins at the other end of this pin's connection.
		/// Each foreach builds a fresh PinEnumerator snapshot.
		/// </summary>
		public System.Collections.IEnumerator GetEnumerator() 
		{ 
			return new PinEnumerator(this); 
		} 

		/// <summary>
		/// Base kinds 0 to 15 are the row numbers of the static tables above, so their order must
		/// match TypeLen, TypeStrings and the rest.
		/// </summary>
		public enum Types
		{ 
			BOOL=0,		
			BYTE=1,		
			SIGNED_BYTE=2,
			SHORT=3,
            UNSIGNED_SHORT=4,
			INT=5,		
            UNSIGNED_INT=6,		
			LONG=7,		
			UNSIGNED_LONG=8,		
			FLOAT=9,
			DOUBLE=10,
			STRING=11,
			DATETIME=12,
			POINTER=13,
			BOOL_POINTER=14,
			STRUCTURE=15,
			/// <summary>
			/// TYPEMASK selects the base kind the tables are indexed by. EXTMASK covers the upper
			/// nibble of the low byte, which holds the ARRAY flag.
			/// </summary>
			TYPEMASK=0x0F,
			EXTMASK=0xF0,
			ARRAY=0x40,
			// The names the block library and the dialogs give these same kinds: equal values, so files,
			// casts and the nibble-indexed tables above keep working whichever name wrote them.
			ANY=BOOL, AUTOMAN=BOOL, Bin=BOOL, BINARY=BOOL, Binary=BOOL, BinaryGreen=BOOL, BinT=BOOL, BIT=BOOL, Bit=BOOL,
			BIT_VALUE=BOOL, BitN=BOOL, Bool=BOOL, BOOLEAN=BOOL, Boolean=BOOL, BooleanVar=BOOL, BOOLINPUT=BOOL,
			CD_DIGITAL=BOOL, DI=BOOL, DIGITAL=BOOL, Digital=BOOL, DIGITAL_DIRECT=BOOL, DIGITAL_INPUT=BOOL,
			DIGITAL_OUTPUT=BOOL, DIGITALIO=BOOL, Discrete=BOOL, ENABLEDBOOL=BOOL, FLAG=BOOL, Input=BOOL, INPUT=BOOL,
			Input_1=BOOL, INPUT_BOOL=BOOL, InputBitPin=BOOL, INT_8U=BOOL, IU=BOOL, NONE=BOOL, None=BOOL, Output=BOOL,
			OUTPUT=BOOL, PIN_DIGITAL=BOOL, Set=BOOL, SINGLE_BIT=BOOL, T_BIT=BOOL, TBIT=BOOL, tBool=BOOL, TYPE_BIT=BOOL,
			Undefined=FLOAT|ARRAY, VARTAG=BOOL, zero=BOOL,
			ArrayBit=BOOL|ARRAY, BIT_ARRAY=BOOL|ARRAY, BitArray=BOOL|ARRAY, BoolArray=BOOL|ARRAY, BoolArrayConst=BOOL|ARRAY,
			_byte=BYTE, BIT_8=BYTE, BITMASK=BYTE, BITSTRING=BYTE, BVCTRL=BYTE, Byte=BYTE, BYTE_8U=BYTE, BYTE_VALUE=BYTE,
			Char=BYTE, CommState=BYTE, DEC=BYTE, DigitalB=BYTE, DIGITALINPUT=BYTE, EXTENDED=BYTE, HEX=BYTE, Input_8=BYTE,
			INTEGER8_BIG=BYTE, kUND8=BYTE, MULTI_BIT=BYTE, PLC_BYTE=BYTE, T_08U=BYTE, T_BYTE=BYTE, tByte=BYTE, TYPE_U8=BYTE,
			UCHAR=BYTE, UINT8=BYTE, UInt8=BYTE, UINT_8=BYTE, UINTEGER8=BYTE, UNSIGNED_8=BYTE, UNSIGNED_BYTE=BYTE, USINT=BYTE, Single=BYTE, BoolConst=BYTE,
			ARR_OF_BYTE=BYTE|ARRAY, ArrayByte=BYTE|ARRAY, BYTE_ARRAY=BYTE|ARRAY, ByteArray=BYTE|ARRAY,
			ByteArrayConst=BYTE|ARRAY, TBUFFER=BYTE|ARRAY, UNSIGNED_BYTE_ARRAY=BYTE|ARRAY, SingleArray=BYTE|ARRAY,
			BYTE_8S=SIGNED_BYTE, Input_8s=SIGNED_BYTE, INT8=SIGNED_BYTE, Int8=SIGNED_BYTE, INT_8=SIGNED_BYTE,
			INTEGER8=SIGNED_BYTE, kSND8=SIGNED_BYTE, SBYTE=SIGNED_BYTE, SByte=SIGNED_BYTE, SIGNED=SIGNED_BYTE,
			SIGNED_8=SIGNED_BYTE, SIGNEDBYTE=SIGNED_BYTE, SignedByte=SIGNED_BYTE, SINT=SIGNED_BYTE, SINTEGER8=SIGNED_BYTE,
			T_08S=SIGNED_BYTE, TYPE_S8=SIGNED_BYTE, BoolParam=SIGNED_BYTE,
			_INT_=SHORT, Input_16s=SHORT, INT16=SHORT, Int16=SHORT, INT_16=SHORT, Integer16=SHORT, kSND16=SHORT,
			REALINPUT=SHORT, Short=SHORT, SIGNED_16=SHORT, SINTEGER16=SHORT, SmallInteger=SHORT, SS_Signed=SHORT, SWORD=SHORT,
			T_16S=SHORT, TYPE_S16=SHORT, WORD_16S=SHORT,
			ArrayInt16=SHORT|ARRAY, SignedInteger16Array=SHORT|ARRAY, SmallIntegerArray=SHORT|ARRAY,
			BIT_16=UNSIGNED_SHORT, DigitalW=UNSIGNED_SHORT, Input_16=UNSIGNED_SHORT, kUND16=UNSIGNED_SHORT,
			SS_Unsigned=UNSIGNED_SHORT, T_16U=UNSIGNED_SHORT, TWORD=UNSIGNED_SHORT, TYPE_U16=UNSIGNED_SHORT,
			UINT16=UNSIGNED_SHORT, UInt16=UNSIGNED_SHORT, UINT_16=UNSIGNED_SHORT, UINTEGER16=UNSIGNED_SHORT,
			UNSIGNED_16=UNSIGNED_SHORT, UNSIGNED_16BIT_INT=UNSIGNED_SHORT, UNSIGNED_WORD=UNSIGNED_SHORT,
			UnsignedInteger16=UNSIGNED_SHORT, UnsignedShort=UNSIGNED_SHORT, UShort=UNSIGNED_SHORT, USHORT=UNSIGNED_SHORT,
			UWord=UNSIGNED_SHORT, WORD=UNSIGNED_SHORT, Word=UNSIGNED_SHORT, WORD_16U=UNSIGNED_SHORT,
			WORD_VALUE=UNSIGNED_SHORT, WORDINPUT=UNSIGNED_SHORT,
			ArrayUns16=UNSIGNED_SHORT|ARRAY, UNSIGNED_WORD_ARRAY=UNSIGNED_SHORT|ARRAY,
			UnsignedInteger16Array=UNSIGNED_SHORT|ARRAY, WORD_ARRAY=UNSIGNED_SHORT|ARRAY, WordArray=UNSIGNED_SHORT|ARRAY,
			WordArrayConst=UNSIGNED_SHORT|ARRAY,
			ANALOG=INT, Analog=INT, ANALOG_INPUT=INT, ANALOG_REVERSE=INT, Analogic=INT, AnalogInput=INT, ANALOGIO=INT,
			CANONICAL_INT=INT, EU=INT, EUS=INT, ID=INT, IL_Signed=INT, Int=INT, INT24=INT, Integer=INT, INTEGER=INT,
			IntegerFromPLC=INT, IntegerS=INT, Internal=INT, INTERNAL_ANALOG=INT, kSND24=INT, Number=INT, NUMBER=INT,
			NUMERIC=INT, output=INT, PIN_ANALOG=INT, PULSE=INT, SBYTE3=INT, Signed24=INT, SIGNED_24=INT,
			TINT=INT, VINT=INT, VNUMBER=INT, WORD_24S=INT, WordImm=INT,
			ArrayInt=INT|ARRAY, CounterArray=INT|ARRAY, IntArray=INT|ARRAY, Integer24Array=INT|ARRAY,
			TimerArray=INT|ARRAY,
			BYTE3=UNSIGNED_INT, IL_Unsigned=UNSIGNED_INT, INTEGER_BIG=UNSIGNED_INT, INTU=UNSIGNED_INT, kUND24=UNSIGNED_INT,
			kUND40=UNSIGNED_INT, POSITIVE_INTEGER=UNSIGNED_INT, T_UINT=UNSIGNED_INT, UINT=UNSIGNED_INT, UInt=UNSIGNED_INT,
			UINT24=UNSIGNED_INT, UINTEGER=UNSIGNED_INT, Unsigned24=UNSIGNED_INT, UNSIGNED_24=UNSIGNED_INT,
			UNSIGNEDINT=UNSIGNED_INT, UnsignedInteger=UNSIGNED_INT, WORD_24U=UNSIGNED_INT,
			ArrayUInt=UNSIGNED_INT|ARRAY, UIntArray=UNSIGNED_INT|ARRAY, UIntArrayConst=UNSIGNED_INT|ARRAY,
			Unsigned24Array=UNSIGNED_INT|ARRAY,
			BYTE_32=LONG, DINT=LONG, Dint=LONG, DInt=LONG, Input_32s=LONG, INT32=LONG, Int32=LONG, INTEGER32=LONG,
			INTEGER_VALUE=LONG, kSND32=LONG, kTime=LONG, Long=LONG, LongInteger=LONG, SBYTE4=LONG, Signed48=LONG,
			SIGNED_32=LONG, SL_Signed=LONG, TYPE_S32=LONG, WORD_32S=LONG,
			DINTArray=LONG|ARRAY, DIntArray=LONG|ARRAY, Integer48Array=LONG|ARRAY, LONG_ARRAY=LONG|ARRAY,
			LongIntegerArray=LONG|ARRAY,
			BIT_32=UNSIGNED_LONG, BYTE4=UNSIGNED_LONG, DWORD=UNSIGNED_LONG, DWord=UNSIGNED_LONG, Input_32=UNSIGNED_LONG,
			kUND32=UNSIGNED_LONG, LWORD=UNSIGNED_LONG, SL_Unsigned=UNSIGNED_LONG, TYPE_U32=UNSIGNED_LONG, UDINT=UNSIGNED_LONG,
			UDint=UNSIGNED_LONG, UDInt=UNSIGNED_LONG, UINT32=UNSIGNED_LONG, UInt32=UNSIGNED_LONG,
			ULong=UNSIGNED_LONG, ULONG=UNSIGNED_LONG, Unsigned48=UNSIGNED_LONG, UNSIGNED_32=UNSIGNED_LONG,
			UNSIGNED_32BIT_INT=UNSIGNED_LONG, UnsignedLong=UNSIGNED_LONG, WORD_32U=UNSIGNED_LONG,
			UDIntArray=UNSIGNED_LONG|ARRAY, Unsigned48Array=UNSIGNED_LONG|ARRAY, UNSIGNED_LONG_ARRAY=UNSIGNED_LONG|ARRAY,
			ANLGC=FLOAT, CURRENCY=FLOAT, Float=FLOAT, FLOAT32=FLOAT, FLOAT_VALUE=FLOAT, FLOATING=FLOAT, IEEE=FLOAT,
			Input_F=FLOAT, kFloat=FLOAT, REAL=FLOAT, Real=FLOAT, Real32=FLOAT, Text=FLOAT,
			VREAL=FLOAT,
			FloatArray=FLOAT|ARRAY, REAL_ARRAY=FLOAT|ARRAY, RealArray=FLOAT|ARRAY,
			COMP_FIXED_1=DOUBLE, COMP_FIXED_2=DOUBLE, COMP_FIXED_3=DOUBLE, Double=DOUBLE, HC20=DOUBLE, kDouble=DOUBLE,
			LREAL=DOUBLE, LReal=DOUBLE,
			LRealArray=DOUBLE|ARRAY,
			ASCII=STRING, Str=STRING, String=STRING, TimeConst=STRING, TIMESTRING=STRING, tString=STRING, VARASCII=STRING, VIRTUAL_TEXT=STRING,
			WStr=STRING,
			TextArray=STRING|ARRAY,
			A_2=DATETIME, DATE=DATETIME, DT=DATETIME, kUNDate=DATETIME, TIME_SINCE_18860101=DATETIME, TIMEX=DATETIME,
			Integer8=DATETIME, Integer8Array=DATETIME|ARRAY,
			MuxLastHigh=POINTER, UINT_PTR=POINTER, Time=POINTER,
			MuxLast=BOOL_POINTER, UDINT_PTR=BOOL_POINTER,
			Any=STRUCTURE, COMPLEX=STRUCTURE, CUST=STRUCTURE, Group=STRUCTURE, kExtraByte=STRUCTURE,
			MISC=STRUCTURE, STRUCT=STRUCTURE, Struct=STRUCTURE, Structure=STRUCTURE, StructVar=STRUCTURE, Tag=STRUCTURE,
			TYPE_VARSTRUC=STRUCTURE, TimeParam=STRUCTURE,
			ARRAY_OF_ANY_STRUCTURE=STRUCTURE|ARRAY, CUST_ARRAY=STRUCTURE|ARRAY, GroupArray=STRUCTURE|ARRAY,
			STRUCT_ARRAY=STRUCTURE|ARRAY, STRUCTURE_ARRAY=STRUCTURE|ARRAY, TagArray=STRUCTURE|ARRAY,
			IntegerArray=STRUCTURE|ARRAY, UDINTS=STRUCTURE|ARRAY, TimeArray=STRUCTURE|ARRAY,
			ARRAY_TYPES=TYPEMASK, kMask=TYPEMASK, Values=TYPEMASK,
			DIMENS=TYPEMASK|ARRAY,
			Array=ARRAY, BUFFER=ARRAY, ROW=ARRAY, VECTORIAL=ARRAY,
			// Kinds of their own, used where a name stands beside its base kind in one switch: the low byte
			// is the base kind (size, colour, range, text), the bits above tell them apart.
			LINT=0x100|LONG, ULINT=0x200|UNSIGNED_LONG, FUINT=0x300|LONG, FUDINT=0x400|UNSIGNED_LONG, TOD=0x500|UNSIGNED_LONG,
			TIME=0x600|LONG, IDINT=0x700|LONG, IMATICSTRING=0x800|STRING, IMATICSTRING254=0x900|STRING, REAL32=0xA00|FLOAT,
			SS_Signed64=0xB00|DOUBLE, SS_Unsigned64=0xC00|DOUBLE, Int64=SS_Signed64, UInt64=SS_Unsigned64,
			// No kind: the step between two structures' keys in the variable dialog, above their type byte and 0x100 array flag.
			DataStruct=0x200
		};
	}
}
