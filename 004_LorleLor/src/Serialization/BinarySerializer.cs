/*
 * Writes an object graph to a stream in a compact binary layout and rebuilds it by reflection. The
 * public Serialize writes a header made of a version string and the root type's full name, then
 * walks the object. Primitives, DateTime, a few array types and a few System.Drawing types are
 * written directly. Other classes have their public fields and properties marked BinSerializable
 * written in ascending Order, with an 8-byte marker standing in for null members. The public
 * Deserialize reads the header, resolves the type name across several assemblies and runs the same
 * walk in reverse, so reader and writer must visit members in identical order with identical
 * widths. Both entry points park the stream in a shared field that every private helper uses.
 */
using System;
using System.IO;
using System.Text;
using System.Reflection;
using System.Collections;
using LorleLor;
using LorleLor.Exceptions;

namespace LorleLor.Serialization
{
	#region Attributi
	//Definisce un attributo di versione di un oggetto serializzabile.
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct, AllowMultiple=true)]
	public class FileVersion : System.Attribute
	{
		/// <summary>
		/// Text written as the first header string of a serialized object; Deserialize reads it
		/// only to skip past it.
		/// </summary>
		public String Version;

		public FileVersion(string version)
		{
			Version=version;
		}
	}

	//Definisce un membro serializzabile. È possibile stabilire l'ordine di serializzazione
	//dei singoli membri passando l'ordine dal costruttore.
	[AttributeUsage(AttributeTargets.Property| AttributeTargets.Field, AllowMultiple=true)]
	public class BinSerializable: System.Attribute
	{
		private int m_Order;
		/// <summary>
		/// Shared by every BinSerializable instance in the process, so implicit orders depend on
		/// the sequence in which attribute instances are constructed.
		/// </summary>
		private static int m_OrderCounter;

		public BinSerializable(int Order)
		{
			// An explicit order also resets the shared counter to that same value, so the next
			// parameterless attribute built takes it as its starting point.
			m_OrderCounter=Order;
			m_Order=Order;
		}

		public BinSerializable()
		{
			// Takes the current counter and then advances it. For example, with the counter at 3
			// this member gets order 3 and the next one gets 4.
			m_Order=m_OrderCounter;
			m_OrderCounter++;
		}

		/// <summary>
		/// Sort key used by SerializeMembers and DeserializeMembers; two members of one type with
		/// the same value make Hashtable.Add throw ArgumentException.
		/// </summary>
		public int Order
		{
			get
			{
				return m_Order;
			}
		}
	}
	#endregion

	///<summary>
	///Serializzatore binario nativo. Utilizzato per le necessità di prodotto non essendo possibile
	///poter serializzare in XML.
	///</summary>
	///<remarks>
	///I tipi serializzabili sono lungo questo elenco:
	///Intero a 32 bit, stringhe (in formato Unicode), booleani, float, double, DateTime
	///e array (in formato Unicode), ArrayList di tipi di dati base sopra elencati.
	///</remarks>
	public class BinarySerializer
	{
		#region Variabili e Costanti
		/// <summary>
		/// The stream in use during one public Serialize or Deserialize call. The private helpers
		/// read and write through it instead of taking a parameter, so one instance cannot run two
		/// operations at once. It is set back to null at the end of each public call.
		/// </summary>
		private Stream m_FileStream;
		/// <summary>
		/// The assembly that resolved the root type in Deserialize; ReadArrayList tries it first
		/// for element type names.
		/// </summary>
		private Assembly m_assembly;
		/// <summary>
		/// Written before an ArrayList element whose type differs from the previous element's, and
		/// followed by the new type's name.
		/// </summary>
		private const ushort ARRAY_DELIMITER_CHANGETYPE=0xFFFF;
		/// <summary>
		/// Written before an ArrayList element of the same type as the previous one, so the reader
		/// reuses the type it last resolved.
		/// </summary>
		private const ushort ARRAY_DELIMITER_SAMETYPE=0x7FFF;
		/// <summary>
		/// Eight-byte pattern written in place of a null member; readers peek eight bytes and
		/// compare them with it.
		/// </summary>
		private const long NULLDATA=0xAA55331155AA55;
		#endregion

		#region Costruzione
		public BinarySerializer()
		{ }

		#endregion

		/// <summary>
		/// Reads the header written by Serialize(Stream, object) and then the body. The stream must
		/// be seekable, because member reads peek ahead and rewind.
		/// </summary>
		public object Deserialize (Stream fs)
		{
			m_FileStream=fs;
			// This first string is the version; it is read only to advance past it.
			ReadStringBSTR(fs);
			String ClassName=ReadStringBSTR(fs);		
			// Lookup order: the entry assembly, then the calling assembly, then the assembly
			// loaded by the name RalroVio, then every assembly already loaded in the AppDomain.
			// All the later steps run only when the entry assembly does not know the name.
			Assembly ThisAssembly=Assembly.GetEntryAssembly();
			Type ClassType=ThisAssembly.GetType(ClassName);
			if(ClassType==null)
			{
				ThisAssembly=Assembly.GetCallingAssembly();
				ClassType=ThisAssembly.GetType(ClassName);				
				if(ClassType==null)
				{
					ThisAssembly=Assembly.Load("RalroVio");
					ClassType=ThisAssembly.GetType(ClassName);
				}
				//La classe di un'altra libreria già caricata (es. GraphFile di DataLoggers letto da PLCSketch)
				foreach(Assembly LoadedAssembly in AppDomain.CurrentDomain.GetAssemblies())
				{
					// The null check keeps the first match, and it makes the loop a no-op once an
					// earlier step has already found the type.
					if(ClassType==null && LoadedAssembly.GetType(ClassName)!=null)
					{
						ThisAssembly=LoadedAssembly;
						ClassType=ThisAssembly.GetType(ClassName);
					}
				}
			}
			// Kept so that ReadArrayList can resolve element type names from the same assembly.
			m_assembly=ThisAssembly;
			Object oOutData=Deserialize(ClassType);
			m_FileStream=null;
			return oOutData;
		}

		///<summary>
		///Clona un oggetto serializzandolo. Richiede che il tipo sia serializzabile.
		///</summary>
		public static object Copy(object source)
		{
			// Makes a round trip through memory. The position is reset to 0 so that Deserialize
			// starts at the header. For user classes the copy is a new graph holding only the
			// members marked BinSerializable.
			BinarySerializer serializer = new BinarySerializer();
			MemoryStream stream = new MemoryStream();
			serializer.Serialize(stream, source);
			stream.Flush();
			stream.Position = 0;
			object res = serializer.Deserialize(stream);
			stream.Close();
			return res;
		}

		///<summary>
		///Serializza un oggetto.
		///</summary>
		public void Serialize (Stream fs, object data)
		{
			// A null root writes nothing at all, not even the header, so the stream is left
			// unchanged.
			if(data==null)
				return;
							
			m_FileStream=fs;
			Type ClassType=data.GetType();
			
			//Scrive la versione
			Object[] CustomAttributes=ClassType.GetCustomAttributes(typeof(FileVersion), true);			
			// Only the first FileVersion found, including inherited ones, is written. A type
			// without one gets an empty string, which WriteStringBSTR stores as two zero bytes.
			if(CustomAttributes.Length>0)
			{
				FileVersion myFileVersion=(FileVersion)CustomAttributes[0];
				WriteStringBSTR(fs, myFileVersion.Version);
			}
			else
			{
				WriteStringBSTR(fs, "");
			}
			
			//Scrive il nome della classe
			WriteStringBSTR(fs, ClassType.FullName);		

			//Serializza l'oggetto
			Serialize(data);
			// Cleared so the instance keeps no reference to the caller's stream after a successful
			// call.
			m_FileStream=null;
		}

		#region Funzioni di Serializzazione
		/// <summary>
		/// Writes one value with no type tag, so the reader must already know the type from the
		/// member's declared type or from an ArrayList delimiter. Enums fall under their underlying
		/// integer TypeCode. Char, Decimal and other codes not listed here reach the default branch
		/// and throw SerializeException.
		/// </summary>
		private void Serialize(object data)
		{
			TypeCode dataTypeCode=Type.GetTypeCode(data.GetType());
			switch(dataTypeCode)
			{
				case TypeCode.String:
					WriteStringBSTR(m_FileStream, (string)data);
					return;
				case TypeCode.Byte:
					m_FileStream.Write(BitConverter.GetBytes((Byte)data), 0, 1);
					return;
				case TypeCode.SByte:
					m_FileStream.Write(BitConverter.GetBytes((SByte)data), 0, 1);
					return;
				case TypeCode.Int16:
					m_FileStream.Write(BitConverter.GetBytes((Int16)data), 0, 2);
					return;
				case TypeCode.UInt16:
					m_FileStream.Write(BitConverter.GetBytes((UInt16)data), 0, 2);
					return;
				case TypeCode.Int32:
					// BitConverter emits the machine's byte order, and each branch writes exactly
					// the size of its type. For example, Int32 5 becomes 4 bytes and Int64 5
					// becomes 8 bytes.
					m_FileStream.Write(BitConverter.GetBytes((Int32)data), 0, 4);
					return;
				case TypeCode.UInt32:
					m_FileStream.Write(BitConverter.GetBytes((UInt32)data), 0, 4);
					return;
				case TypeCode.Int64:
					m_FileStream.Write(BitConverter.GetBytes((Int64)data), 0, 8);
					return;
				case TypeCode.UInt64:
					m_FileStream.Write(BitConverter.GetBytes((UInt64)data), 0, 8);
					return;
				case TypeCode.Single:
					m_FileStream.Write(BitConverter.GetBytes((Single)data), 0, 4);
					return;
				case TypeCode.Double:
					m_FileStream.Write(BitConverter.GetBytes((Double)data), 0, 8);
					return;
				case TypeCode.Boolean:
					// A Boolean takes one byte. BitConverter.ToBoolean reads any non-zero byte
					// back as true.
					m_FileStream.Write(BitConverter.GetBytes((Boolean)data), 0, 1);
					return;
				case TypeCode.DateTime:
					WriteDateTime(m_FileStream, (DateTime)data);
					return;
				case TypeCode.Object:
					// Types are matched by full name. Anything not listed here is treated as a
					// user class and goes through SerializeMembers.
					if(data.GetType().FullName=="System.Collections.ArrayList")
					{
						WriteArrayList(m_FileStream, (ArrayList)data);
						return;
					}
					else if(data.GetType().FullName=="System.String[]")
					{
						WriteStringArray(m_FileStream, (string[])data);
						return;
					}
					else if(data.GetType().FullName=="System.Byte[]")
					{
						WriteByteArray(m_FileStream, (byte[])data);
						return;
					}
					else if(data.GetType().FullName=="System.Single[]")
					{
						WriteSingleArray(m_FileStream, (float[])data);
						return;
					}
					else if(data.GetType().FullName=="System.Double[]")
					{
						WriteDoubleArray(m_FileStream, (double[])data);
						return;
					}
					else if(data.GetType().FullName=="System.Drawing.Point[]")
					{
						WritePointsArray(m_FileStream, (System.Drawing.Point[]) data);
						return;
					}
					else if(data.GetType().FullName=="System.Drawing.Point")
					{						
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.Point)data).X), 0, 4);
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.Point)data).Y), 0, 4);
						return;
					}
					else if(data.GetType().FullName=="System.Drawing.PointF")
					{
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.PointF)data).X), 0, 4);
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.PointF)data).Y), 0, 4);
						return;
					}
					else if(data.GetType().FullName=="System.Drawing.Size")
					{
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.Size)data).Width), 0, 4);
						m_FileStream.Write(BitConverter.GetBytes(((System.Drawing.Size)data).Height), 0, 4);
						return;
					}
					else if(data.GetType().FullName=="System.Drawing.Color")
					{
						// A colour is stored as four bytes in R, G, B, A order. Both readers
						// rebuild it with FromArgb(A, R, G, B), so a named colour comes back as a
						// plain ARGB value.
						m_FileStream.WriteByte(((System.Drawing.Color)data).R);
						m_FileStream.WriteByte(((System.Drawing.Color)data).G);
						m_FileStream.WriteByte(((System.Drawing.Color)data).B);
						m_FileStream.WriteByte(((System.Drawing.Color)data).A);
						return;
					}
					else	
					{
						// A user object is written as its marked members only; a type with no
						// marked members writes zero bytes here.
						SerializeMembers(data);
						return;
					}
				default:
					throw new SerializeException("Non prevista la serializzazione di questo tipo di oggetto (" + Type.GetTypeCode(data.GetType()).ToString() + ")");				
			}
		}

		private void SerializeNull(object data)
		{
			// Writes the 8-byte null marker in place of a member's value; ReadNull and
			// Deserialize2 look for it.
			m_FileStream.Write(BitConverter.GetBytes(NULLDATA), 0, 8);			
		}

		private void SerializeMembers(object data)
		{
			// GetMembers without binding flags returns only public members, static ones included,
			// so a private field is never written even when it is marked. DeserializeMembers
			// builds the same ordering, so both sides agree as long as the Order values match.
			Hashtable SortedFields=new Hashtable();
			foreach(MemberInfo memberInfo in data.GetType().GetMembers())
			{
				if(memberInfo.MemberType==MemberTypes.Property || memberInfo.MemberType==MemberTypes.Field)
				{
					if(memberInfo.GetCustomAttributes(typeof(BinSerializable), true).Length>0)
					{
						// Only the first BinSerializable attribute on a member is used.
						BinSerializable myBinSerializable=(BinSerializable)memberInfo.GetCustomAttributes(typeof(BinSerializable), true)[0];
						SortedFields.Add(myBinSerializable.Order,memberInfo);
					}
				}
			}
			
			MemberInfo[] mfis=new MemberInfo[SortedFields.Count];
			int[] keys=new int[SortedFields.Count];
			SortedFields.Values.CopyTo(mfis,0);
			SortedFields.Keys.CopyTo(keys, 0);
			// Array.Sort reorders mfis together with keys. For example, orders {2, 0, 1} put the
			// member keyed 0 first, whatever order the Hashtable enumerated them in.
			Array.Sort(keys, mfis);

			foreach(MemberInfo memberInfo in mfis)
			{
				
				if(memberInfo.MemberType==MemberTypes.Field)
				{						
					Object myMember=((System.Reflection.FieldInfo)memberInfo).GetValue(data);
					// A non-null value is written with no prefix. A null one becomes the 8-byte
					// marker, which the reader detects by peeking.
					if(myMember!=null)
					{
						Serialize(myMember);
					}
					else
					{						
						SerializeNull(data);
					}
				}
				else if(memberInfo.MemberType==MemberTypes.Property)
				{
					System.Reflection.PropertyInfo myProperty=(System.Reflection.PropertyInfo)memberInfo;									
					// Marked properties must be non-indexed and readable, because GetValue is
					// called with no index arguments.
					Object myValue=myProperty.GetValue(data, null);
					if(myValue!=null)
						Serialize(myValue);
					else
						SerializeNull(data);
				}
			}
		}
		#endregion
		
		#region Funzioni di Deserializzazione

		/// <summary>
		/// Decodes the same way as Deserialize(Type), with two differences. For object types it
		/// first peeks eight bytes for the null marker, and it reads Point and PointF as two
		/// separate 4-byte reads. Primitive branches break to the shared return at the end, while
		/// object branches return directly.
		/// </summary>
		private Object Deserialize2(Type type)
		{
			Object oOutVal;
			Byte[] btBuffer=new Byte[8];
			TypeCode dataTypeCode=Type.GetTypeCode(type);
			switch(dataTypeCode)
			{
				case TypeCode.Int32:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToInt32(btBuffer, 0);
					break;
				case TypeCode.String:
					oOutVal=ReadStringBSTR(m_FileStream);
					break;				
				case TypeCode.Byte:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=btBuffer[0];
					break;
				case TypeCode.Boolean:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=BitConverter.ToBoolean(btBuffer, 0);
					break;
				case TypeCode.Single:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToSingle(btBuffer, 0);
					break;
				case TypeCode.Double:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToDouble(btBuffer, 0);
					break;
				case TypeCode.DateTime:
					oOutVal=ReadDateTime(m_FileStream);
					break;

				case TypeCode.SByte:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=(SByte)btBuffer[0];
					break;
				case TypeCode.Int16:
					m_FileStream.Read(btBuffer, 0, 2);
					oOutVal=BitConverter.ToInt16(btBuffer, 0);
					break;
				case TypeCode.UInt16:
					m_FileStream.Read(btBuffer, 0, 2);
					oOutVal=BitConverter.ToUInt16(btBuffer, 0);
					break;
				case TypeCode.UInt32:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToUInt32(btBuffer, 0);
					break;
				case TypeCode.Int64:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToInt64(btBuffer, 0);
					break;
				case TypeCode.UInt64:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToUInt64(btBuffer, 0);
					break;
				case TypeCode.Object:
					try
					{
						Byte[] btCheckNullBuffer;
						// The peek happens only when more than eight bytes remain. For example,
						// Position 92 and Length 100 give 100 < 100, which is false, so the value
						// is decoded with no peek.
						if(m_FileStream.Position+8<m_FileStream.Length)
						{
							btCheckNullBuffer=new byte[8];
							m_FileStream.Read(btCheckNullBuffer, 0, 8);
							if(BitConverter.ToUInt64(btCheckNullBuffer, 0)==NULLDATA)
							{
								return null;							
							}
							else
							{
								// Not the marker, so the position is rewound and the branch below
								// reads the value from its first byte.
								m_FileStream.Position-=8;
							}
						}					
					}
					catch
					{
						// Any exception raised during the peek, such as one from a stream that
						// cannot report Length or seek, yields null instead of propagating.
						return null;
					}
					if(type.FullName=="System.Collections.ArrayList")
					{
						oOutVal=ReadArrayList(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Byte[]")
					{
						oOutVal=ReadByteArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Single[]")
					{
						oOutVal=ReadSingleArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Double[]")
					{
						oOutVal=ReadDoubleArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.String[]")
					{
						oOutVal=ReadStringArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Point[]")
					{
						oOutVal=ReadPointsArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Point")
					{
						m_FileStream.Read(btBuffer, 0, 4);
						Int32 P1=BitConverter.ToInt32(btBuffer, 0);
						m_FileStream.Read(btBuffer, 0, 4);
						Int32 P2=BitConverter.ToInt32(btBuffer, 0);
						oOutVal=new System.Drawing.Point(P1,P2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.PointF")
					{
						m_FileStream.Read(btBuffer, 0, 4);
						float P1=BitConverter.ToSingle(btBuffer, 0);
						m_FileStream.Read(btBuffer, 0, 4);
						float P2=BitConverter.ToSingle(btBuffer, 0);
						oOutVal=new System.Drawing.PointF(P1,P2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Size")
					{
						m_FileStream.Read(btBuffer, 0, 4);
						Int32 dim1=BitConverter.ToInt32(btBuffer, 0);
						m_FileStream.Read(btBuffer, 0, 4);
						Int32 dim2=BitConverter.ToInt32(btBuffer, 0);
						oOutVal=new System.Drawing.Size(dim1,dim2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Color")
					{
						Byte R=(Byte)m_FileStream.ReadByte();
						Byte G=(Byte)m_FileStream.ReadByte();
						Byte B=(Byte)m_FileStream.ReadByte();
						oOutVal=System.Drawing.Color.FromArgb((Byte)m_FileStream.ReadByte(), R, G, B);
						return oOutVal;
					}
					else
					{											
						if(!IsBinSerializableType(type))
						{
							throw new SerializeException("Errore nella deserializzazione dei dati il tipo " + type.FullName + " non è serializzabile.");
						}
						oOutVal=Activator.CreateInstance(type);
						DeserializeMembers(oOutVal);
						return oOutVal;
					}
				default:
					throw new SerializeException("Non prevista la deserializzazione di questo tipo di oggetto (" + Type.GetTypeCode(type).ToString() + ")");

			}			
			return oOutVal;
		}
		
		/// <summary>
		/// Reads one value whose type the caller supplies, mirroring Serialize(object) byte for
		/// byte. It does no null-marker check of its own; DeserializeMembers does that through
		/// ReadNull.
		/// </summary>
		private Object Deserialize(Type type)
		{
			Object oOutVal;
			Byte[] btBuffer=new Byte[8];
			TypeCode dataTypeCode=Type.GetTypeCode(type);
			switch(dataTypeCode)
			{
				case TypeCode.Int32:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToInt32(btBuffer, 0);
					break;
				case TypeCode.String:
					oOutVal=ReadStringBSTR(m_FileStream);
					break;
				case TypeCode.Boolean:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=BitConverter.ToBoolean(btBuffer, 0);
					break;
				case TypeCode.Byte:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=btBuffer[0];
					break;
				case TypeCode.Single:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToSingle(btBuffer, 0);
					break;
				case TypeCode.Double:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToDouble(btBuffer, 0);
					break;
				case TypeCode.DateTime:
					oOutVal=ReadDateTime(m_FileStream);
					break;

				case TypeCode.SByte:
					m_FileStream.Read(btBuffer, 0, 1);
					oOutVal=(SByte)btBuffer[0];
					break;
				case TypeCode.Int16:
					m_FileStream.Read(btBuffer, 0, 2);
					oOutVal=BitConverter.ToInt16(btBuffer, 0);
					break;
				case TypeCode.UInt16:
					m_FileStream.Read(btBuffer, 0, 2);
					oOutVal=BitConverter.ToUInt16(btBuffer, 0);
					break;
				case TypeCode.UInt32:
					m_FileStream.Read(btBuffer, 0, 4);
					oOutVal=BitConverter.ToUInt32(btBuffer, 0);
					break;
				case TypeCode.Int64:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToInt64(btBuffer, 0);
					break;
				case TypeCode.UInt64:
					m_FileStream.Read(btBuffer, 0, 8);
					oOutVal=BitConverter.ToUInt64(btBuffer, 0);
					break;
				case TypeCode.Object:
					if(type.FullName=="System.Collections.ArrayList")
					{
						oOutVal=ReadArrayList(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Byte[]")
					{
						oOutVal=ReadByteArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Single[]")
					{
						oOutVal=ReadSingleArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Double[]")
					{
						oOutVal=ReadDoubleArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.String[]")
					{
						oOutVal=ReadStringArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Point[]")
					{
						oOutVal=ReadPointsArray(m_FileStream);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Point")
					{
						// Both coordinates come from one 8-byte read, split at offsets 0 and 4,
						// matching the X-then-Y order that Serialize writes.
						m_FileStream.Read(btBuffer, 0, 8);
						Int32 P1=BitConverter.ToInt32(btBuffer, 0);
						Int32 P2=BitConverter.ToInt32(btBuffer, 4);
						oOutVal=new System.Drawing.Point(P1,P2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.PointF")
					{
						m_FileStream.Read(btBuffer, 0, 8);
						float P1=BitConverter.ToSingle(btBuffer, 0);
						float P2=BitConverter.ToSingle(btBuffer, 4);
						oOutVal=new System.Drawing.PointF(P1,P2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Size")
					{
						m_FileStream.Read(btBuffer, 0, 8);
						Int32 dim1=BitConverter.ToInt32(btBuffer, 0);
						Int32 dim2=BitConverter.ToInt32(btBuffer, 4);
						oOutVal=new System.Drawing.Size(dim1,dim2);
						return oOutVal;
					}
					else if(type.FullName=="System.Drawing.Color")
					{
						// The bytes arrive as R, G, B, A, and FromArgb takes alpha first, so index
						// 3 leads. For example, bytes 10 20 30 255 give an opaque colour with
						// R=10, G=20 and B=30.
						m_FileStream.Read(btBuffer, 0, 4);
						oOutVal=System.Drawing.Color.FromArgb(btBuffer[3], btBuffer[0], btBuffer[1], btBuffer[2]);
						return oOutVal;
					}
					else
					{											
						// Only types carrying FileVersion or at least one public BinSerializable
						// member are created. Others throw before any bytes are consumed.
						if(!IsBinSerializableType(type))
						{
							throw new SerializeException("Errore nella deserializzazione dei dati il tipo " + type.FullName + " non è serializzabile.");
						}
						// Activator.CreateInstance needs a public parameterless constructor or a
						// value type; the members are then filled in place.
						oOutVal=Activator.CreateInstance(type);
						DeserializeMembers(oOutVal);
						return oOutVal;
					}
				default:
					throw new SerializeException("Non prevista la deserializzazione di questo tipo di oggetto (" + Type.GetTypeCode(type).ToString() + ")");

			}			
			return oOutVal;
		}

		/// <summary>
		/// Rebuilds the member order exactly as SerializeMembers does and assigns each marked field
		/// or property from the stream in that order. A member added, removed or renumbered on only
		/// one side shifts every later read.
		/// </summary>
		private void DeserializeMembers(object data)
		{
			Hashtable SortedFields=new Hashtable();
			foreach(MemberInfo memberInfo in data.GetType().GetMembers())
			{
				if(memberInfo.MemberType==MemberTypes.Property || memberInfo.MemberType==MemberTypes.Field)
				{
					if(memberInfo.GetCustomAttributes(typeof(BinSerializable), true).Length>0)
					{
						BinSerializable myBinSerializable=(BinSerializable)memberInfo.GetCustomAttributes(typeof(BinSerializable), true)[0];
						SortedFields.Add(myBinSerializable.Order,memberInfo);
					}
				}
			}
			
			MemberInfo[] mfis=new MemberInfo[SortedFields.Count];
			int[] keys=new int[SortedFields.Count];
			SortedFields.Values.CopyTo(mfis,0);
			SortedFields.Keys.CopyTo(keys, 0);
			Array.Sort(keys, mfis);
			
			foreach(MemberInfo memberInfo in mfis)
			{				
				if(memberInfo.MemberType==MemberTypes.Field)
				{
					System.Reflection.FieldInfo myField=(System.Reflection.FieldInfo)memberInfo;
					// Enums were written as their underlying integer. Deserialize reads that
					// integer because GetTypeCode of an enum type returns its underlying code, and
					// Enum.ToObject turns it back into the enum. No null check is needed, because
					// a boxed enum is never null on the writing side.
					if(myField.FieldType.IsEnum)
					{
						myField.SetValue(data, Enum.ToObject(myField.FieldType, Deserialize(myField.FieldType)));
					}
					else
					{
						// For any other field, ReadNull first peeks for the marker. When the
						// marker is found, null is assigned and no value bytes follow it.
						Object myMember=ReadNull() ? null : Deserialize(myField.FieldType);						
						myField.SetValue(data, myMember);												
					}
				}
				else if(memberInfo.MemberType==MemberTypes.Property)
				{
					System.Reflection.PropertyInfo myProperty=(System.Reflection.PropertyInfo)memberInfo;
					if(myProperty.PropertyType.IsEnum)
					{
						myProperty.SetValue(data, Enum.ToObject(myProperty.PropertyType, Deserialize(myProperty.PropertyType)), null);
					}								
					else
					{						
						// Properties follow the same rule, and each marked property needs a
						// setter, because SetValue is called on it.
						myProperty.SetValue(data, ReadNull() ? null : Deserialize(myProperty.PropertyType), null);						
					}							
				}
			}
		}
		#endregion

		#region Funzioni privati

		///<summary>
		///Legge il marcatore che SerializeMembers scrive per un membro nullo (stringa o oggetto);
		///la radice e gli elementi di un ArrayList non sono mai nulli e non lo portano.
		///</summary>
		private bool ReadNull()
		{
			// With fewer than eight bytes left no marker can follow, so nothing is consumed. For
			// example, Position 100 and Length 104 give 108 > 104, and the method returns false
			// with the position unchanged.
			if(m_FileStream.Position+8>m_FileStream.Length)
				return false;
			Byte[] btCheckNullBuffer=new byte[8];
			m_FileStream.Read(btCheckNullBuffer, 0, 8);
			if(BitConverter.ToUInt64(btCheckNullBuffer, 0)==NULLDATA)
				return true;
			// The position is rewound so the caller decodes the value from its first byte; this
			// requires a seekable stream.
			m_FileStream.Position-=8;
			return false;
		}
		
		/// <summary>
		/// An inherited FileVersion on the type is enough. Otherwise the type qualifies if any of
		/// its public fields or properties is marked BinSerializable.
		/// </summary>
		private static bool IsBinSerializableType(Type type)
		{
			if(type.IsDefined(typeof(FileVersion), true))
				return true;
			foreach(MemberInfo memberInfo in type.GetMembers())
			{
				if((memberInfo.MemberType==MemberTypes.Property || memberInfo.MemberType==MemberTypes.Field) && memberInfo.IsDefined(typeof(BinSerializable), true))
					return true;
			}
			return false;
		}
		
		/// <summary>
		/// Layout: a UInt16 holding the character count plus one, then the UTF-16 little-endian
		/// bytes, then a two-byte zero terminator. On a little-endian machine "AB" writes 03 00, 41
		/// 00 42 00, 00 00, eight bytes in all. Null and empty both write just 00 00, so both read
		/// back as the empty string.
		/// </summary>
		private void WriteStringBSTR(Stream fs, String data)
		{
			UnicodeEncoding Encoding=new UnicodeEncoding();
			if(data!=null && data!="")
			{
				fs.Write(BitConverter.GetBytes((UInt16)(data.Length+1)), 0, 2);
				Byte[] btBuffer=Encoding.GetBytes(data);
				fs.Write(btBuffer, 0, btBuffer.Length);
				fs.WriteByte(0);
				fs.WriteByte(0);				
			}
			else
			{
				fs.WriteByte(0);
				fs.WriteByte(0);
			}
		}
		
		/// <summary>
		/// Reads the count, then count*2 bytes including the terminator, but decodes only
		/// (count-1)*2 of them. For example, count 3 reads 6 bytes and decodes 4, giving "AB". A
		/// count of 0 returns "" after consuming only the two count bytes.
		/// </summary>
		private String ReadStringBSTR(Stream fs)
		{
			UnicodeEncoding Encoding=new UnicodeEncoding();
			Byte[] btBuffer=new Byte[2];
			fs.Read(btBuffer, 0, 2);
			UInt16 StrLen=BitConverter.ToUInt16(btBuffer, 0);
			if(StrLen>0)
			{
				btBuffer=new Byte[StrLen*2];
				fs.Read(btBuffer, 0, StrLen*2);
				return Encoding.GetString(btBuffer, 0, (StrLen-1)*2);
			}
			else
			{
				return "";
			}			
		}

		/// <summary>
		/// Writes an Int32 element count, then a two-byte delimiter and a body for each element.
		/// The first element always gets the change-type delimiter, because ClassName starts out
		/// empty. For example, [1, 2, "x"] writes count 3, then FFFF with "System.Int32" and 4
		/// bytes, then 7FFF and 4 bytes, then FFFF with "System.String" and the BSTR for "x". Every
		/// element must be non-null, because GetType is called on each one.
		/// </summary>
		private void WriteArrayList(Stream fs, ArrayList data)
		{
			Byte[] btBuffer=BitConverter.GetBytes(data.Count);
			fs.Write(btBuffer, 0, 4);
			string ClassName="";
			foreach(Object oTest in data)
			{
				string ClassNameTemp=oTest.GetType().FullName;
				if(ClassNameTemp!=ClassName)
				{
					fs.Write(BitConverter.GetBytes(ARRAY_DELIMITER_CHANGETYPE), 0, 2);					
					WriteStringBSTR(fs, ClassNameTemp);
					ClassName=ClassNameTemp;
				}
				else
				{
					fs.Write(BitConverter.GetBytes(ARRAY_DELIMITER_SAMETYPE), 0, 2);
				}
				// Elements are written with no null marker, so ReadArrayList decodes them directly
				// with Deserialize(Type).
				Serialize(oTest);
			}
		}

		private void WriteByteArray(Stream fs, byte[] data)
		{
			// Writes an Int32 length followed by the raw bytes; an empty array is just the four
			// length bytes.
			Byte[] btBuffer=BitConverter.GetBytes(data.Length);
			fs.Write(btBuffer, 0, 4);
			if(data.Length>0)
			{
				fs.Write(data, 0, data.Length);
			}
		}
		
		private void WriteDateTime(Stream fs, DateTime data)
		{
			// Only Ticks are stored, so DateTimeKind is not kept, and ReadDateTime returns a value
			// whose Kind is Unspecified.
			Byte[] btBuffer=BitConverter.GetBytes(data.Ticks);
			fs.Write(btBuffer, 0, 8);		
		}

		private void WritePointsArray(Stream fs, System.Drawing.Point[] data)
		{
			// Writes an Int32 count, then each point as X and Y in 8 bytes.
			Byte[] btBuffer=BitConverter.GetBytes(data.Length);
			fs.Write(btBuffer, 0, 4);
			for(int n=0; n<data.Length; n++)
			{
				fs.Write(BitConverter.GetBytes((data[n]).X), 0, 4);
				fs.Write(BitConverter.GetBytes((data[n]).Y), 0, 4);				
			}
		}

		private void WriteSingleArray(Stream fs, float[] data)
		{
			// Writes an Int32 count followed by 4 bytes per element; WriteDoubleArray below does
			// the same with 8 bytes per element.
			Byte[] btBuffer=BitConverter.GetBytes(data.Length);
			fs.Write(btBuffer, 0, 4);
			for(int n=0; n<data.Length; n++)
			{
				fs.Write(BitConverter.GetBytes(data[n]), 0, 4);				
			}
		}

		private void WriteDoubleArray(Stream fs, double[] data)
		{
			Byte[] btBuffer=BitConverter.GetBytes(data.Length);
			fs.Write(btBuffer, 0, 4);
			for(int n=0; n<data.Length; n++)
			{
				fs.Write(BitConverter.GetBytes(data[n]), 0, 8);				
			}
		}
		
		private void WriteStringArray(Stream fs, string[] data)
		{
			// Null entries go through WriteStringBSTR in the empty form, so they come back as ""
			// rather than null.
			Byte[] btBuffer=BitConverter.GetBytes(data.Length);
			fs.Write(btBuffer, 0, 4);
			for(int n=0; n<data.Length; n++)
			{
				WriteStringBSTR(fs, data[n]);
			}
		}
		
		private String[] ReadStringArray(Stream fs)
		{
			Byte[] btLen=new Byte[4];
			Byte[] btString=new Byte[4];
			fs.Read(btLen, 0, 4);
			// This count sizes the result array, which is then filled with that many BSTR strings
			// in order.
			int LenString=BitConverter.ToInt32(btLen, 0);
			String[] stOutString=new String[LenString];
			for(int n=0; n<LenString; n++)
			{
				stOutString[n]=ReadStringBSTR(fs);
			}
			return stOutString;
		}
		
		
		private Byte[] ReadByteArray(Stream fs)
		{
			Byte[] btLen=new Byte[4];
			fs.Read(btLen, 0, 4);
			int LenByte=BitConverter.ToInt32(btLen, 0);
			Byte[] btByteArray=new Byte[LenByte];
			// A zero length returns an empty array with no further read.
			if(LenByte>0)
			{
				fs.Read(btByteArray, 0, LenByte);
			}
			return btByteArray;
		}		
		
		private Single[] ReadSingleArray(Stream fs)
		{
			Byte[] btLen=new Byte[4];
			Byte[] btSingle=new Byte[4];
			fs.Read(btLen, 0, 4);
			int LenSingle=BitConverter.ToInt32(btLen, 0);
			Single[] fOutSingle=new Single[LenSingle];
			for(int n=0; n<LenSingle; n++)
			{
				fs.Read(btSingle, 0, 4);
				fOutSingle[n]=BitConverter.ToSingle(btSingle, 0);
			}
			return fOutSingle;
		}

		private Double[] ReadDoubleArray(Stream fs)
		{
			Byte[] btLen=new Byte[4];
			Byte[] btDouble=new Byte[8];
			fs.Read(btLen, 0, 4);
			int LenDouble=BitConverter.ToInt32(btLen, 0);
			Double[] fOutDouble=new Double[LenDouble];
			for(int n=0; n<LenDouble; n++)
			{
				fs.Read(btDouble, 0, 8);
				fOutDouble[n]=BitConverter.ToDouble(btDouble, 0);
			}
			return fOutDouble;
		}

		private System.Drawing.Point[] ReadPointsArray(Stream fs)
		{
			Byte[] btLen=new Byte[4];
			Byte[] btDouble=new Byte[8];
			fs.Read(btLen, 0, 4);
			int LenDouble=BitConverter.ToInt32(btLen, 0);
			System.Drawing.Point[] PointArray=new System.Drawing.Point[LenDouble];
			for(int n=0; n<LenDouble; n++)
			{
				// Each point is one 8-byte read, split at offsets 0 and 4 into X and Y, the order
				// WritePointsArray used.
				fs.Read(btDouble, 0, 8);
				PointArray[n].X=BitConverter.ToInt32(btDouble, 0);
				PointArray[n].Y=BitConverter.ToInt32(btDouble, 4);
			}
			return PointArray;
		}
		
		private DateTime ReadDateTime(Stream fs)
		{
			Byte[] btBuffer=new Byte[8];								
			fs.Read(btBuffer, 0, 8);
			return new DateTime(BitConverter.ToInt64(btBuffer, 0));
		}

		private ArrayList ReadArrayList(Stream fs)
		{
			// Reads the count written by WriteArrayList, then a delimiter before each element.
			// Only the change-type delimiter brings a new type name; any other value keeps the
			// type resolved for the previous element.
			Assembly ThisAssembly=m_assembly;			
			ArrayList oOutData=new ArrayList();
			
			Byte[] btLen=new Byte[4];
			Byte[] btDelimiter=new Byte[2];
			Type MyClassType=null;
			fs.Read(btLen, 0, 4);
			int ArrayLen=BitConverter.ToInt32(btLen, 0);
			
			for(int n=0; n<ArrayLen; n++)
			{
				fs.Read(btDelimiter, 0 , 2);
				if(BitConverter.ToUInt16(btDelimiter, 0)==ARRAY_DELIMITER_CHANGETYPE)
				{
					string MyClassName=ReadStringBSTR(fs);
					// Lookup order: the root type's assembly, then Type.GetType (which finds core
					// library types such as System.Int32 and System.String by bare name), then the
					// entry assembly, the assembly named RalroVio and the calling assembly. Last
					// comes a direct mapping for System.Drawing.PointF, whose bare name the
					// earlier lookups may not resolve.
					MyClassType=ThisAssembly.GetType(MyClassName);
					if(MyClassType==null)
					{
						MyClassType=Type.GetType(MyClassName);
						if(MyClassType==null)
						{
							MyClassType=Assembly.GetEntryAssembly().GetType(MyClassName);
							if(MyClassType==null)
							{
								MyClassType=Assembly.Load("RalroVio").GetType(MyClassName);
								if(MyClassType==null)
								{
									MyClassType=Assembly.GetCallingAssembly().GetType(MyClassName);
									if(MyClassType==null && MyClassName=="System.Drawing.PointF")
									{
										MyClassType=typeof(System.Drawing.PointF);
									}
									if(MyClassType==null)
									{											
										// No step knew the name, so the element cannot be created
										// and the whole read stops.
										throw new SerializeException("Errore nella deserializzazione dei dati il tipo " + MyClassName + " non può essere creato.");
									}
								}	
							}
						}
					}
				}
				
				
				// Elements carry no null marker, so each one is decoded directly with the type
				// last resolved.
				Object data=Deserialize(MyClassType);
				oOutData.Add(data);
			}
			return oOutData;
		}
		#endregion

	}
}
