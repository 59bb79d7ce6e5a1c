/*
 * Base description of a PLC variable: its type, size, address, display settings and how it is
 * shown on operator panels. Setting Type recomputes Len for non-array types, and ByteLen combines
 * Len, StructureLen and Pin.TypeLen into the total byte size. FillPin and FillByPin copy settings
 * to and from a Pin. GenerateDisplayNode and GenerateHMINode turn the variable into a display or
 * HMI node, and the latter calls itself once per atom for structure variables. StructureName
 * shares storage with Formula, so the two are one value. Clone, like the subclasses' overrides,
 * copies through a BinarySerializer round trip.
 */
using System;
using System.Text;
using System.IO;

using LorleLor.Serialization;

using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for Variable.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class Variable
	{
		#region "Constructor(s)"

        /// <summary>
        /// Costruttore
        /// </summary>
		public Variable()
		{
			// These defaults describe a read-only, protected digital variable. Derived
			// constructors run afterwards and replace what they need, as MemoryVariable does with
			// a writeable INT16.
			Name			= "";

			Protected		= true;
			// Assigning through the Type property also sets Len from Pin.TypeLen.
			Type			= Pin.Types.DIGITAL;
			AbsoluteAddress	= 0;

			Readable		= true;
			Writeable		= false;
			Remark			= "";
			Address			= "";
			MinValue		= 0.0;
			MaxValue		= 0.0;
			Formula			= "";
			InvFormula		= "";
			EU				= "";
			Digits			= 0;
			// The labels default to the digits themselves, so a digital value reads 0 or 1 until
			// customised.
			ZeroText		= "0";
			OneText			= "1";
		}
		#endregion

		#region "Data member(s)"
        /// <summary>
        /// Backing field for Type, read directly by ByteLen.
        /// </summary>
        private Pin.Types m_type;               // Tipo dati
		#endregion

		#region "Property(ies)"

		/// <summary>
		/// Tipo della variabile
		/// </summary>
		[BinSerializable(1)]
		public Pin.Types Type 
		{
			set 
			{
                m_type = value;

                // Aggiorna la dimensione solo se il tipo non è una struttura
                if ((m_type & Pin.Types.ARRAY) == 0)
                {
                    // Arrays keep Len as set elsewhere, because there it counts elements, as
                    // ByteLen's multiplication shows. Otherwise Len becomes the table entry
                    // indexed by the type's low four bits (value & 15).
                    this.Len = Pin.TypeLen[(int) m_type & 15];
                }
			}
			get 
			{ 
				return m_type; 
			}
		}

        /// <summary>
        /// Lunghezza espressa in byte
        /// </summary>
        public int ByteLen
        {
            get
            {
                // A plain STRUCT is one structure of StructureLen bytes.
                if (m_type == Pin.Types.STRUCT)
                {
                    return this.StructureLen;
                }
                else if (m_type == (Pin.Types.ARRAY | Pin.Types.STRUCT))
                {
                    // For an array of structures, Len elements of StructureLen bytes each; Len 4
                    // with StructureLen 6 gives 24.
                    return this.Len * this.StructureLen;
                }
                else if ((m_type & Pin.Types.ARRAY) == 0)
                {
                    // For a scalar, the table entry of the type with the ARRAY bit masked off; Len
                    // is not consulted.
                    return Pin.TypeLen[(int) (m_type & Pin.Types.STRUCT)];
                }
                else
                {
                    // For an array of a scalar type, Len elements times the element's table entry.
                    return this.Len * Pin.TypeLen[(int) (m_type & Pin.Types.STRUCT)];
                }
            }
        }

        /// <summary>
        /// Formato della variabile calcolato a partire dal numero di decimali
        /// </summary>
		public string Format
		{
            get
            {
                // Builds a composite format string: Digits 3 gives "{0:#0.000}", and Digits 0
                // gives "{0:#0}" with no decimal point.
                string ls_Format = "{0:#0";
                if (this.Digits > 0)
                {
                    ls_Format += ".";
                }
                // Padding to the current length plus Digits appends exactly Digits zeros after the
                // point.
                ls_Format = ls_Format.PadRight(this.Digits + ls_Format.Length, '0');
                ls_Format += "}";
                return ls_Format;
            }
		}
		#endregion

        #region "Utility method(s)"

        /// <summary>
        /// Estrai il numero di decimale da una stringa formato
        /// </summary>
        /// <param name="format">Stringa con il formato es. {0:#0.000}</param>
        /// <returns>Numero di decimali</returns>
        public ushort GetDigits(string format)
        {
            ushort lus_Digits = 0;

            // Counting starts after the first "0." found; without one the format has no decimals
            // and 0 is returned. format must not be null, because this call sits outside the try.
            int li_Index = format.IndexOf("0.");
            if (li_Index < 0)
            {
                return lus_Digits;
            }

            try
            {
                // Every '0' after that point is counted, so "{0:#0.000}" yields 3, the reverse of
                // what the Format property builds.
                for (int li_j = li_Index + 2; li_j < format.Length; li_j++)
                {
                    if (format[li_j] == '0')
                    {
                        lus_Digits++;
                    }
                }
            }
            catch
            {
                lus_Digits = 0;
            }
            return lus_Digits;
        }

        /// <summary>
        /// Genera la copia della variabile
        /// </summary>
        /// <returns>Oggetto deserializzato dalla serializzazione dell'oggetto corrente</returns>
        public virtual object Clone()
        {
            // Writes this instance to a memory stream and reads a new object back, so the copy is
            // built from what the serializer stores. Derived classes repeat the same steps so the
            // cast matches their own type.
            MemoryStream ls_Writer = new MemoryStream();
            BinarySerializer ls_Bin = new BinarySerializer();
            ls_Bin.Serialize(ls_Writer, this);
            // Rewind so Deserialize reads from the start of the written data.
            ls_Writer.Position = 0;

            object lo_Obj = ls_Bin.Deserialize(ls_Writer);

            return (Variable) lo_Obj;
        }

        /// <summary>
        /// Se è una struttura elenca il nome della stessa
        /// </summary>
        public string StructureName
        {
            set
            {
                // The structure name is kept in Formula, so setting one changes the other. A
                // structure variable's Formula is therefore its structure name wherever it is
                // copied to pins or nodes.
                Formula = value;
            }

            get
            {
                return Formula;
            }
        }

        /// <summary>
        /// Copia le proprietà della variabile nel pin
        /// </summary>
        /// <param name="p">Pin da aggiornare</param>
        public void FillPin(Pin p)
        {
            // Only display and scaling settings are copied. The pin's name, type and addresses are
            // left unchanged.
            p.EU = this.EU;
            p.MinValue = this.MinValue;
            p.MaxValue = this.MaxValue;
            p.Digits = this.Digits;
            p.ZeroText = this.ZeroText;
            p.OneText = this.OneText;
            p.Formula = this.Formula;
            p.InvFormula = this.InvFormula;
            p.Deadband = this.Deadband;
        }

        /// <summary>
        /// Copia le proprietà del pin nella variabile
        /// </summary>
        /// <param name="p">Pin da cui leggere</param>
        public void FillByPin(Pin p)
        {
            this.EU = p.EU;
            this.MinValue = p.MinValue;
            this.MaxValue = p.MaxValue;
            this.Digits = p.Digits;
            this.ZeroText = p.ZeroText;
            this.OneText = p.OneText;
            this.Formula = p.Formula;
            this.InvFormula = p.InvFormula;
            this.Deadband = p.Deadband;
            // This runs after the Formula copy and overwrites it, since StructureName writes
            // Formula, so the pin's StructureName wins.
            this.StructureName = p.StructureName;
            // Type is assigned last, through the property, so Len is recomputed from the pin's
            // type for non-array types.
            this.Type = p.Type;
        }
        #endregion

        #region "Serialized data member(s)"

		/// <summary>
		/// Nome della variabile
		/// </summary>
		[BinSerializable(0)]
		public string Name;
		
		/// <summary>
		/// Lunghezza della variabile in byte oppure di una sola struttura
		/// </summary>
		[BinSerializable(2)]
        public Int32 Len;
		
		/// <summary>
		/// Set true by the constructor.
		/// </summary>
		[BinSerializable(3)]
		public bool Readable;
		
		/// <summary>
		/// Decides the access level and rights of display nodes; HMI nodes get read and write
		/// rights whatever this holds.
		/// </summary>
		[BinSerializable(4)]
		public bool Writeable;
		
		/// <summary>
		/// Copied into generated nodes as their remark and display text.
		/// </summary>
		[BinSerializable(5)]
		public string Remark;

		/// <summary>
		/// Indirizzo nella memoria
		/// </summary>
		[BinSerializable(6)]
		public string Address;

		/// <summary>
		/// Riferimento all'oggetto che la contiene
		/// </summary>
		[BinSerializable(7)]
		public Int32 Reference;

		/// <summary>
		/// Tipo di memoria a cui richiedere la variabile
		/// </summary>
		[BinSerializable(8)]
        public MemoryTypes MemoryType;

		[BinSerializable(9)]
		public Int32 ID;

        [BinSerializable(10)]
        public Int32 HMIID;

		/// <summary>
		/// Base address written to display and HMI nodes and shown in hex by ToString. Structure
		/// children add their byte offset to it.
		/// </summary>
		[BinSerializable(11)]
		public int AbsoluteAddress;

		/// <summary>
		/// Bit position, used only for digital nodes.
		/// </summary>
		[BinSerializable(12)]
		public Int32 Bit;

		/// <summary>
		/// Defaults to true here. MemoryVariable and the eXchange I/O variables clear it, and the
		/// eXchange Clone overrides clear it on the copy.
		/// </summary>
		[BinSerializable(13)]
		public bool Protected;

		[BinSerializable(14)]
		public bool ReservedBool1;

		[BinSerializable(15)]
		public bool ReservedBool2;

		/// <summary>
		/// Size of one structure in bytes, used by ByteLen for STRUCT types.
		/// </summary>
		[BinSerializable(16)]
		public int	StructureLen;

		/// <summary>
		/// Limits copied to and from pins and nodes; MemoryVariable presets them to the short
		/// range.
		/// </summary>
		[BinSerializable(17)]
		public double MinValue;
		
		/// <summary>
		/// Valore massimo temporaneo
		/// </summary>
		[BinSerializable(18)]
		public double MaxValue;

		/// <summary>
		/// Also holds the structure name through StructureName. A non-empty value makes an analog
		/// HMI node's canonical type FLOAT32.
		/// </summary>
		[BinSerializable(19)]
		public string Formula;

		[BinSerializable(20)]
		public string InvFormula;

		[BinSerializable(21)]
		public string EU;

		/// <summary>
		/// Number of decimals, which drives the Format property and the number pattern in HMI Xaml.
		/// </summary>
		[BinSerializable(22)]
		public ushort Digits;

		/// <summary>
		/// Deadband da trasmettere alla tele
		/// </summary>
		[BinSerializable(23)]
		public double Deadband;
		
		/// <summary>
		/// Testo da associare al valore 0
		/// </summary>
		[BinSerializable(24)]
		public string ZeroText;
		
		/// <summary>
		/// Testo da associare al valore 1
		/// </summary>
		[BinSerializable(25)]
		public string OneText;

        /// <summary>
        /// Packed as the block code into display and HMI node ids.
        /// </summary>
        [BinSerializable(26)]
        public int UniqueID;

       
		#endregion

		#region "MemoryTypes enumerator"
        
		/// <summary>
		/// Elenco dei tipi di memoria
		/// </summary>
		public enum MemoryTypes
		{
			/// <summary>
			/// GetStringMemoryType maps each of these values to a label.
			/// </summary>
			IO		 = 0,
			VOLATILE = 1,
			NOTVOLATILE = 2,
			ROM = 3,
			SHARED = 4,
			FIXED = 5,
			// Compared by the explorer's variable lists (MainForm.ResourcesAndLibraries); nothing here gives a variable this type.
			CONTEXT = 6
		}
		#endregion

        #region "Generics method(s)"
        /// <summary>
        /// Estrae la stringa che descrive il tipo di memoria
        /// </summary>
        /// <param name="v">Variabile</param>
        /// <param name="plc">PLC</param>
        /// <returns></returns>
        public static string GetStringMemoryType(Variable v, PLC plc)
        {
            // DDCCompact boards use localised resource strings for VOLATILE, NOTVOLATILE and ROM.
            // Other boards, and a null plc, get fixed Italian labels.
            if (plc != null && plc is PLCSketch.DDCCompact)
            {
                if (v.MemoryType == MemoryTypes.IO)
                {
                    return "I/O";
                }
                else if (v.MemoryType == MemoryTypes.VOLATILE)
                {
                    return App.Resources.GetString("STRING_MEMORIES_VOLATILE");
                }
                else if (v.MemoryType == MemoryTypes.NOTVOLATILE)
                {
                    return App.Resources.GetString("STRING_MEMORIES_NOTVOLATILEPOWER");
                }
                else if (v.MemoryType == MemoryTypes.ROM)
                {
                    return App.Resources.GetString("STRING_MEMORIES_NOTVOLATILEONLYPROTOCOL");
                }
                else if (v.MemoryType == MemoryTypes.SHARED)
                {
                    return "Condivisione";
                }
                else if (v.MemoryType == MemoryTypes.FIXED)
                {
                    return "Protetta";
                }
                // Any value without a label here, such as CONTEXT, shows as "-".
                return "-";
            }
                // Wi5000, Ri5000A
                // Wi6000, Ri6000A
            else
            {
                if (v.MemoryType == MemoryTypes.IO)
                {
                    return "I/O";
                }
                else if (v.MemoryType == PLCSketch.Variable.MemoryTypes.VOLATILE)
                {
                    return "Area volatile";
                }
                else if (v.MemoryType == PLCSketch.Variable.MemoryTypes.NOTVOLATILE)
                {
                    return "Area non volatile";
                }
                else if (v.MemoryType == PLCSketch.Variable.MemoryTypes.ROM)
                {
                    return "Area Costanti";
                }
                else if (v.MemoryType == PLCSketch.Variable.MemoryTypes.SHARED)
                {
                    return "Condivisione";
                }
                else if (v.MemoryType == PLCSketch.Variable.MemoryTypes.FIXED)
                {
                    return "Protetta";
                }
                else
                {
                    return "-";
                }
            }
        }
        #endregion

        #region method(s)

        /// <summary>
        /// Override
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Address comes first, then Name, then AbsoluteAddress as six hex digits: Name "T1",
            // Address "A" and AbsoluteAddress 255 give "A T1 A:0x0000FF".
            return string.Format("{1} {0} A:0x{2:X6}", 
                Name, Address, AbsoluteAddress);
        }

        /// <summary>
        /// Genera un nodo grafico di esposizione valore di processo
        /// SILVERENGINE.VARIABLE.MKS.GENERATEDISPLAYNODE
        /// </summary>
        /// <param name="plc">Istanza della scheda che espone la variabile</param>
        /// <returns>Ritorna il nodo non toccabile del Display</returns>
        public virtual VariablesNode GenerateDisplayNode(PLC plc)
        {
            // The node wraps exactly one PanelVariable, filled below by type. Only the exact
            // DIGITAL value and the listed numeric types are handled, so arrays and structures
            // return null before plc is touched.
            VariablesNode RetNode = new VariablesNode();
            PanelVariable Variable = new PanelVariable();
            RetNode.Variables.Add(Variable);
            // Writeable variables get access level 1, all others 0.
            RetNode.AccessLevel = (this.Writeable == true) ? (byte)1 : (byte)0;

            if (this.Type == Pin.Types.DIGITAL)
            {
                // alla tele
                Variable.Code = plc.Code;
                Variable.Address = this.AbsoluteAddress;
                Variable.Bit = this.Bit;

                Variable.OneText = this.OneText;
                Variable.ZeroText = this.ZeroText;
                Variable.AccessRights = (this.Writeable == true) ? HMI.AccessRights.WRITEABLE : HMI.AccessRights.READABLE;
                Variable.Type = this.Type;
                // A digital value takes one unit, located by AbsoluteAddress plus Bit.
                Variable.Len = 1;

                RetNode.Category = BaseNode.Categories.DIGITAL;

                RetNode.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                // Dots are replaced, so "Tank.Level" becomes "Tank_Level".
                RetNode.Name = this.Name.Replace(".", "_");
                RetNode.Remark = this.Remark;
                RetNode.SetDisplayString(RetNode.Remark, false);
                RetNode.Export = true;
            }
            else if (this.Type == Pin.Types.INT8 ||
                this.Type == Pin.Types.UINT8 ||
                this.Type == Pin.Types.INT16 ||
                this.Type == Pin.Types.UINT16 ||
                this.Type == Pin.Types.INT24 ||
                this.Type == Pin.Types.UINT24 ||
                this.Type == Pin.Types.INT32 ||
                this.Type == Pin.Types.UINT32 ||
                this.Type == Pin.Types.FLOAT32 ||
                this.Type == Pin.Types.COMP_FIXED_1 ||
                this.Type == Pin.Types.COMP_FIXED_2 ||
                this.Type == Pin.Types.COMP_FIXED_3)
            {
                // alla tele
                Variable.Code = plc.Code;
                Variable.Address = this.AbsoluteAddress;
                Variable.Type = this.Type;
                Variable.EU = this.EU;
                Variable.MinValue = this.MinValue;
                Variable.MaxValue = this.MaxValue;
                Variable.Formula = this.Formula;
                Variable.Digits = this.Digits;
                // Width is looked up by the full Type value, which in this branch never carries
                // the ARRAY bit.
                Variable.Len = Pin.TypeLen[(int)this.Type];
                Variable.AccessRights = (this.Writeable == true) ? HMI.AccessRights.WRITEABLE : HMI.AccessRights.READABLE;

                RetNode.Name = this.Name.Replace(".", "_");
                RetNode.Remark = this.Remark;
                RetNode.String = RetNode.Name;
                RetNode.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                RetNode.Export = true;
                RetNode.SetDisplayString(RetNode.Remark, false);
            }
            else
            {
                return null;
            }

            // The node ID is packed in place from the board's UniqueID, this variable's UniqueID
            // and sub code 0.
            BaseNode.Panel_SetPLCCode(ref RetNode.ID, plc.UniqueID);
            BaseNode.Panel_SetBlockCode(ref RetNode.ID, this.UniqueID);
            BaseNode.Panel_SetSubCode(ref RetNode.ID, 0);

            return RetNode;
        }

        /// <summary>
        /// Genera un nodo grafico di esposizione valore di processo
        /// SILVERENGINE.VARIABLE.MKS.GENERATEHMINODE
        /// </summary>
        /// <param name="plc">Istanza della scheda che espone la variabile</param>
        /// <param name="exporttype">Destinazione dello schema Qt con HMI locale o export comunicazione su OPC server</param>
        /// <param name="page">Identifica se la variabile è elencata in una pagina di testo o in un elenco di eventi</param>
        /// <returns>Ritorna il nodo non toccabile del Display.HMI</returns>
        public virtual HMINode GenerateHMINode(PLC plc, int SchedulingMilliseconds, HMI.ExportTypes exporttype, bool page)
        {
            // Returns a digital node, an analog node, or a group of analog nodes for a structure.
            // Other types, and structures that yield no children, return null. plc is dereferenced
            // in every branch that builds a node.
            HMINode node = null;

            if (this.Type == Pin.Types.DIGITAL)
            {
                node = new HMIDigitalNode();
                HMIDigitalNode n = (HMIDigitalNode)node;

                n.Code = plc.Code;
                n.Address = this.AbsoluteAddress;
                n.Bit = this.Bit;
                n.OneText = this.OneText;
                n.ZeroText = this.ZeroText;
                // HMI nodes get both read and write rights whatever Writeable holds, unlike
                // display nodes.
                n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                n.SamplingTime = 1000;
                n.Type = this.Type;
                n.Len = 1;

                n.Category = HMI.Categories.DIGITAL;
                n.CanonicalType = Pin.Types.CD_DIGITAL;

                // page selects a page list instead of an item list and is also passed on to
                // SetDisplayString.
                if (page == true)
                {
                    n.DisplayViewType = HMINode.DisplayViewTypes.PAGELIST;
                }
                else
                {
                    n.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
                }
                n.Name = this.Name.Replace(".", "_");
                n.Remark = this.Remark;
                n.SetDisplayString(n.Remark, page);
                n.Export = true;

                if (n.AccessRights == HMI.AccessRights.READABLE)
                {
                    if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
                    {
                        node.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.TextBoxR, n.Remark);
                    }
                }
                else
                {
                    if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
                    {
                        // The "{0}" argument keeps any {0} placeholder of the template for a later
                        // format, while OneText and ZeroText fill {1} and {2}.
                        node.Xaml = string.Format(
                            SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.TextBoxW, n.Remark),
                            "{0}", n.OneText, n.ZeroText);
                       
                    }
                }
            }
            else if (this.Type == Pin.Types.INT8 ||
                this.Type == Pin.Types.UINT8 ||
                this.Type == Pin.Types.INT16 ||
                this.Type == Pin.Types.UINT16 ||
                this.Type == Pin.Types.INT24 ||
                this.Type == Pin.Types.UINT24 ||
                this.Type == Pin.Types.INT32 ||
                this.Type == Pin.Types.UINT32 ||
                this.Type == Pin.Types.FLOAT32 ||
                this.Type == Pin.Types.COMP_FIXED_1 ||
                this.Type == Pin.Types.COMP_FIXED_2 ||
                this.Type == Pin.Types.COMP_FIXED_3)
            {
                node = new HMIAnalogNode();
                HMIAnalogNode n = (HMIAnalogNode)node;

                n.Code = plc.Code;
                n.Address = this.AbsoluteAddress;
                n.Type = this.Type;

                // Without a formula the canonical type is the raw type; with one it is FLOAT32, so
                // a scaled INT16 is exposed as a float.
                if (this.Formula == "")
                {
                    n.CanonicalType = this.Type;
                }
                else
                {
                    n.CanonicalType = Pin.Types.FLOAT32;
                }

                n.EU = this.EU;
                n.MinValue = this.MinValue;
                n.MaxValue = this.MaxValue;
                n.Formula = this.Formula;
                n.InvFormula = this.InvFormula;
                n.Digits = this.Digits;
                // Raw width from Pin.TypeLen, indexed by the exact type value.
                n.Len = Pin.TypeLen[(int)this.Type];
                n.Deadband = this.Deadband;
                n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
                n.SamplingTime = 1000;
                
                n.Name = this.Name.Replace(".", "_");
                n.Remark = this.Remark;
                // DisplayString starts as the name and is then passed through SetDisplayString
                // with the remark.
                n.DisplayString = n.Name;

                if (page == true)
                {
                    n.DisplayViewType = HMINode.DisplayViewTypes.PAGELIST;
                }
                else
                {
                    n.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
                }
                n.Export = true;
                n.SetDisplayString(n.Remark, page);

                // Xaml is produced only for OPC_DATABASETELE exports; other export types leave it
                // unset here.
                if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
                {
                    if (n.AccessRights == (HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE))
                    {
                        // Arguments fill the template as {0} kept literal, {1} EU, {2} the number
                        // pattern, and {3} and {4} MinFormulaValue and MaxFormulaValue. Digits 2
                        // gives the pattern "0.00", and Digits 0 gives "0". The invariant culture
                        // keeps the dot as the decimal separator.
                        node.Xaml = string.Format(System.Globalization.NumberFormatInfo.InvariantInfo,
                            SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.EditTextBoxW, n.Remark),
                            "{0}", n.EU, (Digits == 0) ? "0" : "0." + new string('0', this.Digits), n.MinFormulaValue, n.MaxFormulaValue);
                    }
                    else
                    {
                        node.Xaml = string.Format(System.Globalization.NumberFormatInfo.InvariantInfo,
                            SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.EditTextBoxR, n.Remark),
                            "{0}", n.EU, (Digits == 0) ? "0" : "0." + new string('0', this.Digits), n.MinFormulaValue, n.MaxFormulaValue);
                    }
                }
                               
            }
            else if ((this.Type & Pin.Types.STRUCT) == Pin.Types.STRUCT)
            {
                // Any type with all STRUCT bits set, array or not, is expanded into a group named
                // after the variable.
                HMINodeGroup n = new HMINodeGroup(this.Name);

                // The layout comes from the current project's structure of that name; if none is
                // found, no node is returned.
                StructType s = App.CurrentProject.GetStructure(this.StructureName);

                if (s == null)
                {
                    return null;
                }

                if (s != null)
                {
                    // Running byte offset of the current atom inside the structure.
                    int li_Block_Address = 0;

                    foreach (Atom l_Atom in s.Atoms)
                    {
						// Each atom becomes a temporary Variable so the scalar branches above
						// build its node. Its UniqueID stays 0, so the children's HMIIDs carry
						// block code 0.
						Variable v = new Variable();

                        v.Type = this.Type;
                        // Setting Type through the property also sets the temporary variable's
                        // Len.
                        v.Type = l_Atom.Type;
                        v.MinValue = l_Atom.MinValue;
                        v.MaxValue = l_Atom.MaxValue;
                        v.Formula = l_Atom.Formula;
                        v.InvFormula = l_Atom.InvFormula;
                        v.Digits = l_Atom.Digits;
                        v.Deadband = l_Atom.Deadband;
                        v.EU = l_Atom.EU;
                        v.ZeroText = l_Atom.ZeroText;
                        v.OneText = l_Atom.OneText;
                        v.Name = l_Atom.Name;

						// Recursive call. An atom that is itself a structure recurses again and
						// finds its layout through the atom's Formula, which StructureName reads.
						HMINode n1 = v.GenerateHMINode(plc,
							SchedulingMilliseconds, exporttype, page);
						
						// Only analog children are kept and readdressed. Digital atoms add no
						// child here, though their length still advances the offset.
						if( n1 is HMIAnalogNode)
						{
							(n1 as HMIAnalogNode).Address = this.AbsoluteAddress + li_Block_Address;
                        
							if (n1 != null)
							{
								n.AddNode(n1);
							}
						}
                        // The offset advances by every atom's Len(): atoms of lengths 2, 4 and 1
                        // at AbsoluteAddress 100 get addresses 100, 102 and 106.
                        li_Block_Address += l_Atom.Len();                        
                    }

                    // A structure with no analog atoms yields null rather than an empty group.
                    if (n.Nodes.Count > 0)
                    {
                        node = n;
                    }
                    else
                    {
                        return null;
                    }
                }
            }
            else
            {
                return null;
            }            
            
            // The HMIID is packed from the board's UniqueID, this variable's UniqueID and sub code
            // 0. For a group, only the group's own id is set here.
            HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref node.HMIID, this.UniqueID);
            HMINode.HMIID_SetSubCode(ref node.HMIID, 0);

            return node;
        }
        #endregion
	}
}
