using System;
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.Serialization;
using System.IO;

namespace PLCSketch
{

	/// <summary>
	/// Summary description for HMINode.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class HMINode : IComparable, ICloneable
	{
		// campi comuni a tutti
		public static int DisplayCharacters;
		[BinSerializable(0)]
		public long HMIID;
		public enum NodeTypes {GROUP, LEAF};
		[BinSerializable(2)]
		public NodeTypes NodeType;
		// Name
		[BinSerializable(3)]
		public string Name;
		//Remark
		[BinSerializable(4)]
		public string Remark;
		[BinSerializable(5)]
		public bool ShowRemark;

		[BinSerializable(6)]
		public int SamplingTime;
		[BinSerializable(7)]
		public bool Export;

		public enum Protocols {	DRIVER_IPIC=100,
								DRIVER_EZ80=102,
								DRIVER_EZ80PLUS=103,
								DRIVER_MODBUSRTU=104,
								DRIVER_MODBUSASCII=105,
								DRIVER_MODULO=106,
								DRIVER_MODBUSTCP=107,
                                DRIVER_SELRIVOOVERIP=108,
                                DRIVER_SELRIVOOVERSERIAL=109,
								DRIVER_SIMULATOR=199,
								DRIVER_MODBUSASCII_VIPENERGY=230
								};

		[BinSerializable(8)]
		public HMI.Categories Category;
		[BinSerializable(9)]
		public HMI.AccessRights AccessRights;
		[BinSerializable(10)]
		public string DisplayString;

		public enum DisplayViewTypes : int
		{
			ITEMLIST,
			PAGELIST,
			AGGREGATION
		}

		[BinSerializable(11)]
		public DisplayViewTypes DisplayViewType;

		[BinSerializable(13)]
		public int StartData1;
		[BinSerializable(14)]
		public int StartData2;
		[BinSerializable(15)]
		public int StartData3;
		[BinSerializable(16)]
		public int StartData4;
		[BinSerializable(21)]
		public int AccessLevel;

		[BinSerializable(22)]
		public Protocols Protocol;

		[BinSerializable(23)]
		public int ProtocolFlags;

		[BinSerializable(24)]
		public DisplayNode.Sources SourceProtocol;

		/// <summary>
		/// standard EU o devianza etc
		/// </summary>
		[BinSerializable(25)]
		public int eucode;

		/// <summary>
		/// questa è la flag che deve essere usata per definire se un item deve essere inquadrato
		/// nel ciclo di scansione
		/// </summary>
		[BinSerializable(26)]
		public bool Syncronize;

		[BinSerializable(27)]
		public bool ReservedBool1;

		[BinSerializable(28)]
		public bool ReservedBool2;

		[BinSerializable(29)]
		public string Xaml;

		public HMINodeGroup Parent;
		public DisplayNode DisplayNode;

		public static int HMIID_PLCCode(long hmiid)
		{
			// Bits 32-55 of the id hold the PLC code; the top byte is dropped by the 0xffffff
			// mask.
			return (int)((hmiid >> 32) & 0xffffff);
		}

		public static int HMIID_BlockCode(long hmiid)
		{
			// Bits 8-31 hold the block code, 24 bits wide, so block 0x000102 with subcode 0x03
			// gives low word 0x00010203.
			return (int)((hmiid >> 8) & 0xffffff);
		}

		public static byte HMIID_SubCode(long hmiid)
		{
			// The lowest byte holds the subcode.
			return (byte)((hmiid) & 0xff);
		}

		public static void HMIID_SetPLCCode(ref long hmiid, int newvalue)
		{
			// Keeps the low 32 bits (block and subcode) and puts the new value above them; a
			// newvalue wider than 24 bits also fills the top byte.
			hmiid = (hmiid & 0xffffffff) | ((long)newvalue << 32);
		}

		public static void HMIID_SetBlockCode(ref long hmiid, int newvalue)
		{
			// The mask keeps PLC code and subcode and zeroes bits 8-31 and the top byte before the
			// new block code is ORed in.
			hmiid = (hmiid & 0x00ffffff000000ff) | ((long)newvalue << 8);		// cancello la parte block e la metto con il nuovo valore
		}

		public static void HMIID_SetSubCode(ref long hmiid, byte newvalue)
		{
			// The mask keeps bits 8-55 and zeroes the subcode and the top byte, so a value set
			// above bit 55 is lost here.
			hmiid = (hmiid & 0x00ffffffffffff00) | newvalue;		// cancello la parte subcode e la metto con il nuovo valore
		}

		public virtual bool IsExportable()
		{
			// Items under an aggregation parent are never exportable, whatever Export says.
			if((Parent != null) && (Parent.DisplayViewType == DisplayViewTypes.AGGREGATION))   // un elemento di aggregazione non è mai exportable
				return false;
			return Export;
		}

		public string DisplayStringPadded()
		{
			string st = DisplayString;
			if(Parent != null)
				if(Parent.DisplayViewType == DisplayViewTypes.ITEMLIST)
				{
				// ogni valore ha "space"+"display_string"
					st = " "+st;
					// Item rows are one display line wide; the leading space matches the cursor
					// column used by the cursor variant.
					st = st.PadRight(DisplayCharacters, ' ');                               // padding in funzione della caratteristica del DISPLAY
				}
				else
					st = st.PadRight(DisplayCharacters*2, ' ');                             // padding in funzione della caratteristica del DISPLAY
			// With no parent the string is returned unpadded.
			return st;

		}

		public string DisplayStringPaddedWithCursor()
		{
			string st = DisplayString;
			// Unlike DisplayStringPadded, this dereferences Parent without a check, so it needs a
			// parent.
			if(Parent.DisplayViewType == DisplayViewTypes.ITEMLIST)
			{
				// ogni valore ha "space"+"display_string"
				st = ">"+st;
				// The ">" takes the same column as the leading space in DisplayStringPadded, so
				// both versions line up.
				st = st.PadRight(DisplayCharacters, ' ');                               // padding in funzione della caratteristica del DISPLAY
			}
			else
				st = st.PadRight(DisplayCharacters*2, ' ');                             // padding in funzione della caratteristica del DISPLAY
			return st;

		}

		public string DisplayStringFilled()
		{
			string PaddedDisplayString = DisplayStringPadded();
			string StandardDisplayString = GetStandardDisplayString();
			string DisplayStringFilled = "";

			// per gli aggregati il DisplayStringFilled non viene letto
			// metto all'indice desiderato la stringa
			if(this.DisplayViewType != HMINode.DisplayViewTypes.AGGREGATION)
				if(this.StartData1 >= 0)
					if( (this.StartData1 + StandardDisplayString.Length) <= PaddedDisplayString.Length )
					{
						// The standard string overwrites the padded label from StartData1; e.g.
						// width 16, StartData1 13, "OFF" fills columns 13-15.
						DisplayStringFilled +=		PaddedDisplayString.Substring(0 , this.StartData1);		// assegno la stringa iniziale
						DisplayStringFilled +=		StandardDisplayString;									// aggiungo la stringa standard
						// e fino a fondo la stringa iniziale
						for(int i=this.StartData1 + StandardDisplayString.Length ; i < PaddedDisplayString.Length ; i++)
							DisplayStringFilled += PaddedDisplayString[i].ToString();
					}
					else DisplayStringFilled =	PaddedDisplayString;									// non c'entra, metto quella standard
				else DisplayStringFilled =	PaddedDisplayString;                                        // non c'entra, metto quella standard
			else DisplayStringFilled =	PaddedDisplayString;

			return DisplayStringFilled;
		}

		public string ShowText
		{
			get
			{
				if(ShowRemark)
					return Remark;
				else
					return Name;
			}
		}

		public HMINode()
		{
			NodeType=NodeTypes.GROUP;
			Export = true;
			Parent = null;
			SourceProtocol = DisplayNode.Sources.EZ80;
			Name="";
			Xaml="";
			Remark="";
			DisplayViewType=DisplayViewTypes.ITEMLIST;
			DisplayString="";
			AccessRights=HMI.AccessRights.READABLE;
			StartData1 = -1;
			StartData2 = -1;
			StartData3 = -1;
			StartData4 = -1;
			AccessLevel = 0;
			Protocol = Protocols.DRIVER_EZ80PLUS;
		}

		internal void SearchAndChangeDescriptionAllTree(string originalString, string newString)
		{
			// Only Remark is rewritten; Name is left as it is. Recursion covers every level of
			// nested groups.
			Remark = Remark.Replace(originalString, newString);
			if(this is HMINodeGroup)
				foreach(HMINode node in (this as HMINodeGroup).Nodes)
				{
						node.SearchAndChangeDescriptionAllTree(originalString, newString);
				}

		}

		/// <summary>
		/// Shifts the Address of every non-group node below this one by the same amount; a
		/// non-group that is not an HMIBaseNode would throw here.
		/// </summary>
		internal void SearchAndChangeOffsetAllTree(int offsetaddress)
		{
			if(this is HMINodeGroup)
			{
				foreach(HMINode node in (this as HMINodeGroup).Nodes)
				{
					node.SearchAndChangeOffsetAllTree(offsetaddress);
				}
			}
			else
				(this as HMIBaseNode).Address += offsetaddress;
		}

		/// <summary>
		/// inquadra la stringa all'interno degli spazi disponibili
		/// inquadra la stringa all'interno degli spazi disponibili (12 che diventeranno 13 x la "*")
		/// </summary>
		/// <param name="sourcestring">stringa sorgente</param>
		/// <param name="page">page=true --> 24 caratteri; page=false -->  12 caratteri e 1 di indice</param>
		public void SetDisplayString(String sourcestring, bool page)
		{
			bool endflag=false;
			string[] findstring={"di","-","Programma","Collettore","Sicurezza","Regolatore","Ambiente",
									 "Setpoint","Entalpia","Frequenza","Contatore","Minuti","Filtro","Verticale",
									 "Ripresa","Inverter","Avviamento","Avvio","Mandata","Saturazione","Serranda",
									 "Serrande","Esterna","Umidificatore","Valvola Miscelatrice","Valvola","Temperatura",
									 "Temp","Allarme","All","Stato","Ventilatore","Umidità", "Pressione", "Pompa", "Acqua"};
			// Must stay index-aligned with findstring; an empty entry deletes the word.
			string[] replacestring={"","","Prog","Col","Sic","","Amb",
									 "SP","H","f","Conta","min","Filt","Ver",
									 "Rip","Inv","Avvio","","Man","Sat","Serr",
									 "Serr","Est","Umidif","Valvola","Val","Temp",
									 "T","All","","","Vent","UR", "P", "P", "H2O"};
			int length=0;                                           // lunghezza massima stringa sorgente


			if(! (this is HMINodeGroup))							// solo per le variabili
			{
				string StandardDisplayString = GetStandardDisplayString();						// dimensione della stringa standard "24h" o "on"
				// se sono in modalità page la lunghezza massima è 2x16 meno la lunghezza della stringa di default
				if(page)
				{
					// se sono in page abbiamo due spazi di inserimento
					// da verificare se viene usata l'ultima cifra o no
					length = DisplayCharacters - StandardDisplayString.Length - 1;
					// Page mode uses two display lines, so the value is placed right-aligned at
					// the end of the second line.
					StartData1 = DisplayCharacters*2-StandardDisplayString.Length;		// imposto posizione di default xkè la standard string è sempre la stessa
				}
				else
				{
					// se sono in item meno l'ultimo carattere è riservato all'indice
					length = DisplayCharacters - StandardDisplayString.Length - 1 - 1;
					// Item mode puts the value right-aligned on the single line.
					StartData1 = DisplayCharacters-StandardDisplayString.Length;		// imposto posizione di default xkè la standard string è sempre la stessa
				}
			}
			else												// xx i gruppi
			{
				// se sono in page abbiamo due righe di inserimento
				length = DisplayCharacters;
				// per item devo mettere lo - per indicare il gruppo
				if(!page)
					length--;
			}

			// When the standard string fills the width there is no room for a label and the label
			// is left empty.
			if(length<=0)                                           // non ci sono posti liberi
			{
				DisplayString="";
				return;
			}
			int offindex = 0;
			int i, index=0;
			string basestring = sourcestring.Trim();                // stringa base su cui inquadrare salvo gli spazi finali
			if(basestring.Length <= length)                         // se è più corta di quella base non facciamo nulla
				endflag=true;
			while(! endflag)
			{
				string uppereastring = basestring.ToUpper();        // rendo maiuscola la stringa per il confronto
				string replace="";
				// Search restarts after the last word used, so each abbreviation is applied at
				// most once per call and the list order sets priority: "Valvola Miscelatrice" must
				// come before "Valvola", "Temperatura" before "Temp".
				for(i=offindex ; i < findstring.Length ; i++)
				{
					// Only whole words count: a match must sit at the start or after a space, and
					// end at the string end or before a space.
					if((index = uppereastring.IndexOf(findstring[i].ToUpper())) >= 0)
						if(
							((index == 0) && (findstring[i].Length >= uppereastring.Length)) ||                             // prima (esiste)
							( (index == 0) && (((index+findstring[i].Length) < uppereastring.Length) &&
							 (uppereastring[index+findstring[i].Length] == ' ') ) ) ||          // prima (non esiste una parola prima)
							( (index > 0) && ((index+findstring[i].Length) < uppereastring.Length) &&
							 (uppereastring[index-1] == ' ') && (uppereastring[index+findstring[i].Length] == ' ') ) ||  // in mezzo
							( (index > 0) && ((index+findstring[i].Length) == uppereastring.Length) &&
							 (uppereastring[index-1] == ' ') ) )                                                         // solo una parola
							{
								// offindex is one past the matched entry, so
								// replacestring[offindex-1] is its replacement.
								offindex=i+1;												// overlevelflag
								replace = findstring[i];                              // se ha trovato una delle parole la sostituisce
								break;
							}
				}
				// All entries tried without reaching the length, so the loop ends and the string
				// is truncated below.
				if(i>=findstring.Length)                                // ha già fatto tutte le repleace
					break;
				if(replace != "")
				{
					if(replacestring[offindex-1].Length>0)
                        basestring = basestring.Remove(index,replace.Length).Insert(index,replacestring[offindex-1]);
					else
						basestring = basestring.Remove(index,replace.Length);
					// dopo ogni sostituzione tolgo eventuali caratteri spazi consecutivi)
					string newbasestring = "";
					// Removing a word can leave double spaces; they are collapsed to one so the
					// length check sees the real width.
					bool flagspace = false;
					for(i=0 ; i < basestring.Length ; i++)
					{
						if(basestring[i] == ' ')
						{
							if(!flagspace)
							{
								flagspace = true;
								newbasestring += basestring[i].ToString();
							}
						}
						else
						{
							flagspace = false;
							newbasestring += basestring[i].ToString();
						}
					}
					basestring = newbasestring.Trim();
				}
				if(basestring.Length <= length)                     // se è più corta di quella base non facciamo nulla
					endflag=true;
			}
			if(!endflag)
				basestring =  basestring.Substring(0,Math.Min(length,basestring.Length));	// non abbiamo trovato nessuna corrispondenza
			// An all-removed label shows "*" instead of an empty field.
			if(basestring.Trim() == "")							// assegno * per dire che non c'è nulla
				basestring = "*";

			DisplayString = basestring;
		}

        public string GetStandardEUDisplayString(Pin.Types type)
        {
            // deve restituire una stringa lunga quanto il massimo valore in formato VN
            // vengono gestiti solo i NON negativi
            if (eucode == 0)
            {
                // Code 0 reserves as many digits as the decimal form of the type maximum, e.g. a
                // max of 65535 gives "00000".
                return "".PadLeft(Pin.MaxValues[(int)type].ToString().Length, '0');
            }
            if (eucode == 1)
            {
                // Code 1 reserves the hexadecimal width of the type maximum.
                return Convert.ToString((long)Pin.MaxValues[(int)type],16);
            }
            if (eucode == 2)
                return "59";
            if (eucode == 3)
                return "23";
            if (eucode == 4)
                return "31";
            if (eucode == 5)
                return "12";
            if (eucode == 6)
                return "99";
            if (eucode == 7)
                return "7";
            if (eucode == 8)
                return "OFF";
            // Any other code below 16 reserves two characters.
            return "xx";
        }

        public virtual string GetStandardDisplayString()
        {
            return "XX";
        }


        /// <summary>
		/// Stringa di path
		/// </summary>
		/// <param name="pathseparator">separatore</param>
		/// <returns>stringa di path</returns>
		public string Path(string pathseparator)
		{
			if(Parent != null && Parent.Name != "" && Parent.Parent != null)
			{
				// Recursion stops at a root child or at a parent with an empty name, so the top
				// level is not part of the path.
				return Parent.Path(pathseparator)+pathseparator+ShowText;
			}
			else
				if(Parent==null)
					return "";
				else
					return ShowText;
		}

		/// <summary>
		/// Stringa OPC
		/// </summary>
		/// <param name="opcserver">string</param>
		public string OPCPath(string opcserver)
		{
			string opcstring;
			if(Parent != null && Parent.Name != "")
			{
				if(this is HMINodeGroup)
				{
					opcstring = opcserver+":"+(Parent.Path(".")+"."+Name);
				}
				else
				{
					// Leaf nodes are written in brackets, groups with a dot.
					opcstring = opcserver+":"+(Parent.Path(".")+"["+Name+"]");
				}
				// riproposizione equivalente STRIP

				int endindex = opcstring.IndexOf(':');
				int startindex = opcstring.IndexOf('.');
				bool flagnoprefix = false;
				if(startindex == -1)
				{
					flagnoprefix = true;
					startindex = opcstring.IndexOf('[');
				}

				// Text between ":" and the first "." or "[" is the first path segment; when it
				// equals the server name it is dropped so the server is not repeated.
				string servername = opcstring.Substring(endindex+1, startindex-endindex-1);

				if(servername == opcserver)
				{
					if(!flagnoprefix)
						opcstring = opcstring.Substring(0, endindex+1)+opcstring.Substring(startindex+1 , opcstring.Length-startindex-1);
					else
						opcstring = opcstring.Substring(0, endindex+1)+opcstring.Substring(startindex , opcstring.Length-startindex);
				}
			}
			else
				if(this is HMINodeGroup)
				{
					opcstring = opcserver+":"+Name;
				}
				else
				{
					opcstring = opcserver+":["+Name+"]";
				}

			return opcstring;
		}

		/// <summary>
		/// restituisce la stringa di Path del nodo con la Name e non la ShowText
		/// </summary>
		/// <param name="pathseparator">separatore</param>
		/// <returns>stringa di path</returns>
		public string PathName(string pathseparator)
		{
			if(Parent != null && Parent.Name != "")
			{
				// Uses Path for ancestors, so only this node uses Name and its parents use
				// ShowText.
				return Parent.Path(pathseparator)+pathseparator+Name;
			}
			else
				return ShowText;
		}



		public virtual void Syncro(HMINode node)
		{
			Name = node.Name;
			Remark = node.Remark;
			AccessRights = node.AccessRights;
			Xaml = node.Xaml;
		}

		#region IComparable Members

		public int CompareTo(object obj)
		{
			// confronto le stringhe original_name
			if(obj is HMINode)
				return String.Compare(this.Name , (obj as HMINode).Name);
			// Non-nodes compare as equal, not as an error.
			return 0;
		}

		#endregion

		#region ICloneable Members

		public virtual object Clone()
		{
			return null;
		}

		#endregion


		#region *** OPC BROWSER FILLS

		internal void FillOPCItemElement(ref OPCItemElement item)
		{
			HMINode node = this;
			if(node	!= null)
			{
				// Not chained with else, so a clock node also goes on to the later checks;
				// HMIClockNode is an HMIBaseNode and reaches the last branch, which overwrites its
				// data types and Description.
				if(node is HMIClockNode)
				{
					HMIClockNode cnode = node as HMIClockNode;
					// Addresses go out as six hex digits, e.g. 4096 gives "001000".
					item.Address				= string.Format("{0:X6}", cnode.Address);
					item.Len					= cnode.Len;
					item.DDCCode				= (byte)cnode.Code;
					item.NativeDataType	= typeof(System.Byte[]).FullName;
					item.CanonicalDataType	= typeof(DateTime).FullName;
					item.SamplingRate			= cnode.SamplingTime;
					item.ItemType				= NativeItemType.Time;
					item.Description			= this.Remark;
					item.ProtocolFlags			= this.ProtocolFlags;
				}
				if(node is HMIDigitalNode)
				{
					HMIDigitalNode dnode = node as HMIDigitalNode;
					item.OneText				= dnode.OneText;
					item.ZeroText				= dnode.ZeroText;
					item.Bit					= dnode.Bit;
					item.ItemType				= NativeItemType.Digital;
					item.Address				= string.Format("{0:X6}", dnode.Address);
					item.Len					= dnode.Len;
					item.SamplingRate			= dnode.SamplingTime;
					item.CanonicalDataType	= Pin.GetTypeName(dnode.CanonicalType);
					item.DDCCode				= (byte)dnode.Code;
					item.Description			= this.Remark;
					item.ProtocolFlags			= this.ProtocolFlags;
				}
				else if(node is HMIAnalogNode)
				{
					HMIAnalogNode anode = node as HMIAnalogNode;
					item.Format					= anode.Format;
					item.Formula				= anode.Formula;
					item.InvFormula			= anode.InvFormula;
					item.UM						= anode.EU;
					item.Address				= string.Format("{0:X6}", anode.Address);
					item.Len					= Pin.GetTypeLen(anode.Type);
					item.DDCCode				= (byte)anode.Code;
					item.NativeDataType		= Pin.GetTypeName(anode.Type);
					item.CanonicalDataType	= Pin.GetTypeName(anode.CanonicalType);
					item.SamplingRate			= anode.SamplingTime;
					item.Min					= anode.MinValue;
					item.Max					= anode.MaxValue;
					item.Deadband				= anode.Deadband;
					item.ItemType				= NativeItemType.Analog;
					item.Description			= this.Remark;
					item.ProtocolFlags			= this.ProtocolFlags;
				}
				else if(node is HMIBufferNode)
				{
					HMIBufferNode bnode = node as HMIBufferNode;
					item.Description			= bnode.Remark;
					item.Address				= string.Format("{0:X6}", bnode.Address);
					item.Len					= bnode.Len;
					item.DDCCode				= (byte)bnode.Code;
					item.NativeDataType		= typeof(System.Byte[]).FullName;
					item.CanonicalDataType	= typeof(System.Byte[]).FullName;
					item.SamplingRate			= bnode.SamplingTime;
					item.ItemType				= NativeItemType.Buffer;
					item.Description			= this.Remark;
					item.ProtocolFlags			= this.ProtocolFlags;
				}
				else if (node is HMIBaseNode)
				{
					HMIBaseNode bnode = node as HMIBaseNode;
					item.Description			= bnode.Remark;
					item.Address				= string.Format("{0:X6}", bnode.Address);
					item.Len					= bnode.Len;
					item.DDCCode				= (byte)bnode.Code;
					item.NativeDataType		= Pin.GetTypeName(bnode.Type);
					item.CanonicalDataType	= Pin.GetTypeName(bnode.CanonicalType);
					item.SamplingRate			= bnode.SamplingTime;
					item.Description			= this.Remark;
					item.ProtocolFlags			= this.ProtocolFlags;
					// Pin type values with bit 64 set are sent as buffers.
					if (((int)bnode.Type & 64) == 64)
						item.ItemType			= NativeItemType.Buffer;
				}
			}
		}
		#endregion *** OPC BROWSER FILLS	
	}
}
