/*
 * Builds a tree of panel nodes: each node holds its children in Nodes, a back link in Parent, and
 * an 18-byte ConfigurationBuffer whose fixed offsets hold addresses, string data, access bits and
 * view flags, read and written through typed properties. Clone copies a node by running it through
 * BinarySerializer, then rebuilds the Parent links with LinkParent. SetDisplayString shortens a
 * label to fit the row by swapping listed Italian words for abbreviations, and the padding methods
 * lay the resulting String out for item or page views. The navigation helpers skip children whose
 * Export flag is off and wrap around at either end, and static helpers pack PLC, block and sub
 * codes into a 64-bit id.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using LorleLor.IO;
using LorleLor.Serialization;
using CalvoRix.Lib;

namespace PLCSketch
{
	// 0 //ITEMLIST
	// 1 //PAGELIST

	[FileVersion("CFG_V01")]
    public class BaseNode : IComparable, ICloneable
    {
        /// <summary>Offsets added to a block's UniqueID for its setpoint nodes (POnOffBlockWce); the same range as BlockBaseID.</summary>
        public enum BlockSubCode { PONOFF_SETPOINTS = BlockBaseID.PONOFF_DAY, PONOFF_SETPOINTS1 = BlockBaseID.PONOFF_CONF }

        /// <summary>
        /// Categories fall in numbered ranges (0–3, 100–102, 110–111, 200, 300, 400, 800), not in
        /// one run.
        /// </summary>
        public enum Categories
        {
            ANALOG_INPUT = 0,
            ANALOG_OUTPUT,
            REGS,
            RONOFFS,
            PID_NODE = 100,
            RONOFF_NODE,
            PONOFF_NODE,
            ALARM = 110,
            DIGITAL,
            CLOCK = 200,
            TIMER_NODE = 300,
            COMPENSATOR_NODE = 400,
            PUMPS = 800
        }

        /// <summary>
        /// ITEMLIST rows are one DisplayCharacters wide with a leading marker column, and PAGELIST
        /// rows are twice that width, as laid out by DisplayStringPadded.
        /// </summary>
        public enum DisplayViewTypes
        {
            ITEMLIST = 0,
            PAGELIST = 1,
            // Compared by the variables editor (one-row display lengths); no node here is given it.
            SEA = 2,
        }

        public const int DisplayCharacters = 24;

        /// <summary>
        /// Equals the size of the ConfigurationBuffer both constructors allocate.
        /// </summary>
        public const int NODEBASE_LEN = 18;
        public Rectangle Rectangle;
        /// <summary>
        /// Each serialized field has its own BinSerializable index, and the indexes skip from 3 to
        /// 10.
        /// </summary>
        [BinSerializable(0)]
        public byte[] ConfigurationBuffer;

        [BinSerializable(1)]
        public ArrayList Nodes;

        [BinSerializable(2)]
        public string Name;

        [BinSerializable(3)]
        public string Remark;

        [BinSerializable(10)]
        public bool Export;

        [BinSerializable(11)]
		public UInt16 MyAddress;

        [BinSerializable(12)]
        public string String;

        [BinSerializable(13)]
        public bool Syncronize;

        [BinSerializable(14)]
        public long ID;

        [BinSerializable(15)]
        public Categories Category;

        [BinSerializable(16)]
        public DisplayViewTypes DisplayViewType;

        [BinSerializable(17)]
        public int ReseverdInt1;
        [BinSerializable(18)]
        public int ReseverdInt2;
        [BinSerializable(19)]
        public int ReseverdInt3;

        [BinSerializable(20)]
        public bool IsDefault;

        [BinSerializable(21)]
        public bool ReservedBool;

        /// <summary>
        /// Set by AddNode, InsertNode and LinkParent. Display padding and CreateBuffer read the
        /// parent's DisplayViewType through it.
        /// </summary>
        public BaseNode Parent;

        /// <summary>
        /// Together with SyncronizedNode, cleared across a whole subtree by TotalChilds when
        /// cancelsyncro is true.
        /// </summary>
        public bool Syncronized;

        public BaseNode SyncronizedNode;


        /// <summary>
        /// Writes the shortened label into String. It works out how many letters fit, then keeps
        /// replacing whole words from testoStrabb with the matching entry of testoStr until the
        /// text fits or the table runs out. Whatever is still too long is then cut.
        /// </summary>
        public void SetDisplayString(string sourcestring, bool page)
        {
            bool ok = false;
            // Parallel to testoStr: entry i is replaced by testoStr[i], and an empty replacement
            // deletes the word. Longer phrases come before their prefixes ("Valvola Miscelatrice"
            // before "Valvola", "Temperatura" before "Temp"), so the longer one wins.
            string[] testoStrabb = new string[] { "di","-", "Programma", "Collettore", "Sicurezza", "Regolatore", "Ambiente", "Setpoint",
			"Entalpia", "Frequenza", "Contatore", "Minuti", "Filtro", "Verticale", "Ripresa", "Inverter", "Avviamento", "Avvio", "Mandata", "Saturazione",
			"Serranda", "Serrande", "Esterna", "Umidificatore", "Valvola Miscelatrice", "Valvola", "Temperatura", "Temp", "Allarme", "All", "Stato", "Ventilatore",
			"Umidità", "Pressione", "Pompa", "Acqua", "Produzione", "Abilitazione", "Primario", "Secondario", "Termosifoni", "Manuale", "Automatico"};

            string[] testoStr = new string[] { "", "","Prog", "Col", "Sic", "", "Amb", "SP", "H", "f", "Conta", "min", "Filt", "Ver", "Rip", "Inv",
			"Avvio", "", "Man", "Sat", "Serr", "Serr", "Est", "Umidif", "Valvola", "Val",
			"Temp", "T", "All", "", "", "Vent", "UR", "P", "P", "H2O", "Prod.", "Abilit.", "Prim.", "Second.", "Termosif.", "Man.", "Auto" };
            int letters = 0;
            // A variable row must also hold the unit string from the first PanelVariable.
            // StartData places that value at the right end of the row, which is the second row in
            // page view.
            if (this is VariablesNode){ // is Variable Node
                PanelVariable v = (this as VariablesNode).Variables[0] as PanelVariable;
                string str = v.GetStandardEUDisplayString(v.Type);
                if (page)
                {
                    // Example: a unit string of length 3 in page view leaves DisplayCharacters − 4
                    // letters for the label, and the value starts at 2·DisplayCharacters − 3.
                    letters = HMINode.DisplayCharacters - str.Length - 1;
                    v.StartData = HMINode.DisplayCharacters * 2 - str.Length;
                }
                else
                {
                    // Item view loses one more column than page view, for the leading marker that
                    // DisplayStringPadded and DisplayStringPaddedWithCursor add.
                    letters = HMINode.DisplayCharacters - str.Length - 1 - 1;
                    v.StartData = HMINode.DisplayCharacters - str.Length;
                }
            }
            else
            {
                letters = HMINode.DisplayCharacters;
                if (!page)
                {
                    // Same marker column as above, so plain nodes get DisplayCharacters − 1
                    // letters in item view.
                    letters--;
                }
            }

            // A unit string as long as the row leaves no room, so the label becomes empty.
            if (letters <= 0)
            {
                this.String = "";
                return;
            }
            int j = 0;
            int index = 0;
            string thestring = sourcestring.Trim();
            if (thestring.Length <= letters)
            {
                ok = true;
            }
            else
            {
                ok = false;
            }
            // j carries over between passes, so each table entry is tried at most once per call,
            // in table order. A replacement can be shortened again by a later entry, as with
            // "Temperatura" → "Temp" → "T".
            while (!ok)
            {
                string ctmp = thestring.ToUpper();
                string searchstring = "";
                int i = j;
                for (; i < testoStrabb.Length; i++)
                {
                    // The search runs on an upper-cased copy, so it ignores case. IndexOf finds
                    // only the first occurrence, and if that one is not a whole word the entry is
                    // skipped.
                    index = ctmp.IndexOf(testoStrabb[i].ToUpper());
                    if (index >= 0)
                    {
                        // Accepts whole words only: the whole string, a word at the start followed
                        // by a space, a word between spaces, or a word at the end preceded by a
                        // space. "All" is therefore not matched inside "Allarme".
                        if (((((index == 0) && (testoStrabb[i].Length >= ctmp.Length)) ||
                            ((index == 0) && ((index + testoStrabb[i].Length) < ctmp.Length) && (ctmp[index + testoStrabb[i].Length] == ' ')) ||
                            ((index > 0) && ((index + testoStrabb[i].Length) < ctmp.Length) && (ctmp[index - 1] == ' ') && (ctmp[index + testoStrabb[i].Length] == ' ')) ||
                            ((index > 0) && ((index + testoStrabb[i].Length) == ctmp.Length) && (ctmp[index - 1] == ' ')))))
                        {
                            j = i + 1;
                            searchstring = testoStrabb[i];
                            break;
                        }
                    }
                }
                // No entry matched, so the table is exhausted and the loop ends with the text
                // still too long.
                if (i >= testoStrabb.Length)
                {
                    break;
                }
                if (searchstring != "")
                {
					if (testoStr[j - 1].Length > 0)
					{
                    	// Example with 10 letters: "Temperatura Mandata" becomes "Temperatura Man"
                    	// (entry 18), which is still 15 long. The next pass starts at entry 19 and
                    	// turns it into "Temp Man", which fits.
                    	thestring = thestring.Remove(index, searchstring.Length).Insert(index, testoStr[j - 1]);
					}
					else {
                    	thestring = thestring.Remove(index, searchstring.Length);
					}
                    string newstring = "";
                    bool lastspacefound = false;
                    // Removing a word can leave double spaces. This collapses each run of spaces
                    // to one, and the Trim below drops the spaces at the ends.
                    for (i = 0; i < thestring.Length; i++)
                    {
                        if (thestring[i] == ' ')
                        {
                            if (lastspacefound == false)
                            {
                                lastspacefound = true;
                                newstring += thestring[i].ToString();
                            }
                        }
                        else
                        {
                            lastspacefound = false;
                            newstring += thestring[i].ToString();
                        }
                    }
                    thestring = newstring.Trim();
                }
                if (thestring.Length <= letters)
                {
                    ok = true;
                }
                else
                {
                    ok = false;
                }
            }
            if (!ok)
            {
                // Hard cut once no abbreviation helps, keeping the first letters characters.
                thestring = thestring.Substring(0, Math.Min(letters, thestring.Length));
            }
            if (thestring.Trim() == "")
            {
                // A label that ends up empty is shown as "*".
                thestring = "*";
            }
            this.String = thestring;
        }
		
		public virtual bool CanHaveChildren()
		{
			return true;				
		}

        /// <summary>
        /// A node whose own Export flag is false is reported as not exportable.
        /// </summary>
        public bool IsExportable()
        {
            if (Export==false)
            {
                return false;
            }
            foreach (BaseNode nd in Nodes)
            {
                if (nd.Export == true)
                {
                    return true;
                }
            }
            return true;
        }

        /// <summary>
        /// Counts only the direct children whose Export flag is set. Grandchildren are not counted.
        /// </summary>
        public int ExportChilds()
        {
            int counter = 0;
            foreach (BaseNode nd in Nodes)
            {
                if (nd.Export == true)
                {
                    ++counter;
                }
            }
            return counter;
        }

        /// <summary>
        /// Copies fields from node only when node has Syncronize set. Name is always copied, and
        /// the panel's flags decide whether Remark, String, AccessLevel and Export follow.
        /// AccessLevel lives in ConfigurationBuffer byte 11.
        /// </summary>
        public virtual void Syncro(BaseNode node, OperatorPanel panel)
        {
			if (node.Syncronize==true) 
			{
				Name=node.Name;
                if (panel.SyncroRemarks)
                {
                    Remark = node.Remark;
                }
                if (panel.SyncroPanelStrings)
                {
                    String = node.String;
                }
                if (panel.SyncroAccessRights)
                {
                    AccessLevel = node.AccessLevel;
                }
                if (panel.SyncroExport)
                {
                    Export = node.Export;
                }
			}
        }

        public virtual void SyncroAddress(BaseNode node, OperatorPanel panel)
        {
        }

        /// <summary>
        /// Id layout: bits 32–55 hold the PLC code, bits 8–31 the block code, bits 0–7 the sub
        /// code. Example: 0x0000000500001203 gives PLC 5, block 0x12, sub 3.
        /// </summary>
        public static int Panel_PLCCode(long hmiid)
        {
            return (int)((hmiid >> 32) & 0xffffff);
        }

        public static int Panel_BlockCode(long hmiid)
        {
            return (int)((hmiid >> 8) & 0xffffff);
        }

        public static byte Panel_SubCode(long hmiid)
        {
            return (byte)(hmiid & 0xff);
        }


        public static void Panel_SetPLCCode(ref long hmiid, int newvalue)
        {
            // Keeps the low 32 bits (block and sub code) and puts newvalue above them. newvalue is
            // not masked to 24 bits here.
            hmiid = (hmiid & 0xffffffffL) | ((long)newvalue << 32);
        }

        public static void Panel_SetBlockCode(ref long hmiid, int newvalue)
        {
            // The mask keeps bits 0–7 and 32–55, so the sub code and PLC code survive while the
            // block code is replaced.
            hmiid = (hmiid & 0xffffff000000ffL) | ((long)newvalue << 8);
        }

        public static void Panel_SetSubCode(ref long hmiid, byte newvalue)
        {
            // The mask keeps bits 8–55 before the new low byte is ORed in.
            hmiid = (hmiid & 0xffffffffffff00L) | newvalue;
        }

        /// <summary>
        /// An empty str falls back to the name with underscores shown as spaces, so "Temp_Mandata"
        /// displays as "Temp Mandata".
        /// </summary>
        public static string CreateDisplayString(string strname, string str, DisplayViewTypes parentviewtype)
        {
            if (str == "")
            {
                return strname.Replace("_", " ");
            }
            else
            {
                return str;
            }
        }
        
		public int NodeLen
		{
			get{return ConfigurationBuffer.Length;}
		}

		/// <summary>
		/// Virtual, so a subclass can report a write length different from the buffer size. The
		/// base class returns the same value as NodeLen.
		/// </summary>
		public virtual int NodeLenToWrite
		{
			get{return ConfigurationBuffer.Length;}
		}

        public BaseNode()
        {
            // The buffer must exist before NodeType and AccessLevel are assigned, because those
            // properties write into it.
            Nodes = new ArrayList();
            ConfigurationBuffer = new byte[18];
            NodeType = 0;
            String = "New";
            Remark = "";
            Name = "";
            Syncronize = true;
            AccessLevel = 0;
            Export = true;
        }

        /// <summary>
        /// Unlike the parameterless constructor, this one leaves Syncronize and AccessLevel at
        /// their defaults (false and 0).
        /// </summary>
        public BaseNode(string name)
        {
            Nodes = new ArrayList();
            ConfigurationBuffer = new byte[18];
            NodeType = 0;
            Remark = "";
            Name = name;
            String = "New";
            Export = true;
        }
		
		/// <summary>
		/// The base version only copies the parent's view type into bit 0 of byte 13. A root node
		/// has no parent and keeps its current bit.
		/// </summary>
		public virtual void CreateBuffer(PanelCompiler compiler)
		{
			if (Parent!=null)
			{
				InternalDisplayViewType=Parent.DisplayViewType;        	
			}
		}

		/// <summary>
		/// Appends node and makes this node its Parent. InsertNode does the same at a given
		/// position.
		/// </summary>
		public void AddNode(BaseNode node)
		{
            Nodes.Add(node);
            node.Parent = this;
        }

        public void Remove(BaseNode node)
        {
            Nodes.Remove(node);
        }

        public void InsertNode(BaseNode node, int index)
        {
            Nodes.Insert(index, node);
            node.Parent = this;
        }

		/// <summary>
		/// Adds up bytes 0–13 and stores the low 16 bits of the sum in bytes 14–15, low byte first.
		/// Example: a sum of 300 gives byte 14 = 44 and byte 15 = 1. Call it after the other fields
		/// are set.
		/// </summary>
		public virtual void CalcCheckSum()
		{
            int i = 0;
            for (int j = 0; j < 14; j++)
            {
                i += ConfigurationBuffer[j];
            }
            ConfigurationBuffer[14] = (byte)i;
            ConfigurationBuffer[15] = (byte)(i >> 8);
        }

        /// <summary>
        /// Buffer layout: 0–1 parent, 2–3 left brother, 4–5 right brother, 6–7 child, 8–9 string
        /// address, 10 string length, 11 access and user nibbles, 12 node type, 13 view and speed
        /// bits, 14–15 checksum. The 16-bit values use BitConverter's platform byte order.
        /// </summary>
        public UInt16 StringAddress
        {
            get
            {
                int offset = 8;
                return BitConverter.ToUInt16(ConfigurationBuffer, offset);
            }

            set
            {
                int offset = 8;
                byte[] newvalue = BitConverter.GetBytes(value);
                ConfigurationBuffer[offset] = (newvalue)[0];
                ConfigurationBuffer[offset + 1] = (newvalue)[1];
            }
        }

        /// <summary>
        /// Low nibble of byte 11, shared with User in the high nibble, so only the value's low 4
        /// bits are kept. Example: AccessLevel 3 with User 2 gives 0x23.
        /// </summary>
        public byte AccessLevel
        {
            get
            {
                int offset = 11;
                return (byte)((ConfigurationBuffer[offset] & 0xf));
            }

            set
            {
                int offset = 11;
                ConfigurationBuffer[offset] &= 0xf0;
                ConfigurationBuffer[offset] |= (byte)((value & 0xf));
            }
        }

        public byte User
        {
            get
            {
                int offset = 11;
                return (byte)((ConfigurationBuffer[offset] & 0xf0) >> 4);     
            }

            set
            {
                int offset = 11;
                ConfigurationBuffer[offset] &= 0X0F;
                ConfigurationBuffer[offset] |= (byte)((value & 0xf) << 4);
            }
        }

        public byte NodeType
        {
            get
            {
                int offset = 12;
                return ConfigurationBuffer[offset];
            }

            set
            {
                int offset = 12;
                ConfigurationBuffer[offset] = ConfigurationBuffer[offset];
                ConfigurationBuffer[offset] = value;
            }
        }

        /// <summary>
        /// The setter ignores lengths above two rows (2·HMINode.DisplayCharacters) and keeps the
        /// old byte.
        /// </summary>
        public byte StringLen
        {
            get
            {
                int offset = 10;
                return ConfigurationBuffer[offset];
            }

            set
            {
                int offset = 10;
                ConfigurationBuffer[offset] = ConfigurationBuffer[offset];
                if ((value <= HMINode.DisplayCharacters * 2)&& (value >=0))
                {
                    ConfigurationBuffer[offset] = value;
                }
            }
        }

        /// <summary>
        /// Bits 4–5 of byte 13, which also holds the view-type bit 0. The setter masks value to 2
        /// bits, so 5 is stored as 1 and the other bits are left as they are.
        /// </summary>
        public byte Speed
        {
            get
            {
                int offset = 13;
                return (byte)((ConfigurationBuffer[offset] & 0x30) >> 4);
            }

            set
            {
                int offset = 13;
                ConfigurationBuffer[offset] = (byte)((ConfigurationBuffer[offset] & (~0x30)) | ((value & 0x3) << 4));
            }
        }

        public UInt16 ParentAddress
        {
            get
            {
                int offset = 0;
                return BitConverter.ToUInt16(ConfigurationBuffer, offset);
            }

            set
            {
                int offset = 0;
                byte[] newvalue = BitConverter.GetBytes(value);
                ConfigurationBuffer[offset] = (newvalue)[0];
                ConfigurationBuffer[offset + 1] = (newvalue)[1];
            }
        }

        public UInt16 SXBrotherAddress
        {
            get
            {
                int offset = 2;
                return BitConverter.ToUInt16(ConfigurationBuffer, offset);
            }

            set
            {
                int offset = 2;
                byte[] newvalue = BitConverter.GetBytes(value);
                ConfigurationBuffer[offset] = (newvalue)[0];
                ConfigurationBuffer[offset + 1] = (newvalue)[1];
            }
        }

        public UInt16 DXBrotherAddress
        {
            get
            {
                int offset = 4;
                return BitConverter.ToUInt16(ConfigurationBuffer, offset);
            }

            set
            {
                int offset = 4;
                byte[] newvalue = BitConverter.GetBytes(value);
                ConfigurationBuffer[offset] = (newvalue)[0];
                ConfigurationBuffer[offset + 1] = (newvalue)[1];
            }
        }

        public UInt16 ChildAddress
        {
            get
            {
                int offset = 6;
                return BitConverter.ToUInt16(ConfigurationBuffer, offset);
            }

            set
            {
                int offset = 6;
                byte[] newvalue = BitConverter.GetBytes(value);
                ConfigurationBuffer[offset] = (newvalue)[0];
                ConfigurationBuffer[offset + 1] = (newvalue)[1];
            }
        }

        /// <summary>
        /// Bit 0 of byte 13: set means PAGELIST, clear means ITEMLIST. Any other enum value, such
        /// as SEA, is written as ITEMLIST.
        /// </summary>
        public DisplayViewTypes InternalDisplayViewType
        {
            get
            {
                int bit = 0;
                int offset = 13;
                if ((ConfigurationBuffer[offset] & (1 << bit)) != 0)
                    return DisplayViewTypes.PAGELIST;
                else
                    return DisplayViewTypes.ITEMLIST;
            }
            set
            {
                int bit = 0;
                int offset = 13;
                ConfigurationBuffer[offset] &= (byte)(~(1 << bit));
                if (value == DisplayViewTypes.PAGELIST)
                    ConfigurationBuffer[offset] |= (byte)(1 << bit);
            }
        }
		
		/// <summary>
		/// Picks the editor dialog by node type: VariablesNode and ClockNode get their own editors,
		/// and GroupNode and every other type get the base editor.
		/// </summary>
		public static PLCSketch.UI.UIPanelNodeEditBase CreateDialog(BaseNode node, Project project)
		{
			if(node is GroupNode)
			{
				return new PLCSketch.UI.UIPanelNodeEditBase(node, project);
			}
			else if(node is VariablesNode)
			{
				return new PLCSketch.UI.UIPanelNodeEditVariables(node, project);
			}
			else if(node is ClockNode)
			{
				return new PLCSketch.UI.UIPanelNodeEditClock(node, project);
			}
			return new PLCSketch.UI.UIPanelNodeEditBase(node, project);
		}

        /// <summary>
        /// Looks backwards from k for the nearest child with Export set. If there is none before k,
        /// it wraps to the last exported child, and it returns null when no child is exported.
        /// </summary>
        public BaseNode GetPreviousNode(int k)
        {
            bool found = false;
            BaseNode node = (BaseNode)Nodes[k];
            for (int i = k - 1; i >= 0; i--)
            {
                node = (BaseNode)Nodes[i];
                if (node.Export == true)
                {
                    found = true;
                    node = (BaseNode)Nodes[i];
                    break;
                }
            }
            if (found == true)
            {
                return node;
            }
            else
            {
                return GetLastNode();
            }
        }

        /// <summary>
        /// False when child k itself is not exported. Otherwise true when no exported child comes
        /// after it.
        /// </summary>
        public bool IsLast(int k)
        {
            if (((BaseNode)Nodes[k]).Export == true)
            {
                if (k >= Nodes.Count - 1)
                {
                    return true;
                }
                else
                {
                    bool found = false;
                    for (int i = k + 1; i < Nodes.Count; i++)
                    {
                        if (((BaseNode)Nodes[i]).Export == true)
                        {
                            found = true;
                            break;
                        }
                    }
                    return !found;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Mirror of IsLast: true only when child k is exported and no exported child comes before
        /// it.
        /// </summary>
        public bool IsFirst(int k)
        {
            if (((BaseNode)Nodes[k]).Export == true)
            {
                if (k == 0)
                {
                    return true;
                }
                else
                {
                    bool found = false;
                    for (int i = 0; i < k; i++)
                    {
                        if (((BaseNode)Nodes[i]).Export == true)
                        {
                            found = true;
                            break;
                        }
                    }
                    return !found;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Forward counterpart of GetPreviousNode, wrapping to GetFirstNode after the last exported
        /// child.
        /// </summary>
        public BaseNode GetNextNode(int k)
        {
            bool found = false;
            BaseNode node = (BaseNode)Nodes[k];
            for (int i = k + 1; i < Nodes.Count; i++)
            {
                node = (BaseNode)Nodes[i];
                if (node.Export == true)
                {
                    found = true;
                    node = (BaseNode)Nodes[i];
                    break;
                }
            }
            if (found == true)
            {
                return node;
            }
            else
            {
                return GetFirstNode();
            }
        }

        /// <summary>
        /// Reads Nodes[0] before the loop, so Nodes must not be empty. It returns null when
        /// children exist but none is exported.
        /// </summary>
        public BaseNode GetFirstNode()
        {
            bool found = false;
            BaseNode node = (BaseNode)Nodes[0];
            for (int i = 0; i < Nodes.Count; i++)
            {
                node = (BaseNode)Nodes[i];
                if (node.Export == true)
                {
                    found = true;
                    node = (BaseNode)Nodes[i];
                    break;
                }
            }
            if (found == true)
            {
                return node;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Same rules as GetFirstNode, scanning from the end. Nodes must not be empty.
        /// </summary>
        public BaseNode GetLastNode()
        {
            bool found = false;
            BaseNode node = (BaseNode)Nodes[Nodes.Count - 1];
            for (int i = Nodes.Count - 1; i >= 0; i--)
            {
                node = (BaseNode)Nodes[i];
                if (node.Export == true)
                {
                    found = true;
                    node = (BaseNode)Nodes[i];
                    break;
                }
            }
            if (found == true)
            {
                return node;
            }
            else
            {
                return null;
            }
        }
		
		public virtual string GetStandardDisplayString()
		{
			return "";
		}

        /// <summary>
        /// In item view the text gets a leading space and is padded to DisplayCharacters. In page
        /// view it is padded to twice that. PadRight never shortens, and a node without a parent is
        /// returned unpadded.
        /// </summary>
        public string DisplayStringPadded()
        {
            string str;
            str = String;
            if (Parent != null)
            {
                if (Parent.DisplayViewType == DisplayViewTypes.ITEMLIST)
                {
                    str = " " + str;
                    str = str.PadRight(HMINode.DisplayCharacters, ' ');
                }
                else
                {
                    str = str.PadRight(HMINode.DisplayCharacters * 2, ' ');
                }
            }
            return str;
        }

        /// <summary>
        /// Same layout as DisplayStringPadded, but the item-view marker column shows "&gt;" to mark
        /// the selected row. It reads Parent without checking it.
        /// </summary>
        public string DisplayStringPaddedWithCursor()
        {
            string str;
            
            str = String;
            if (Parent.DisplayViewType == DisplayViewTypes.ITEMLIST)
            {
                str = ">" + str;
                str = str.PadRight(HMINode.DisplayCharacters, ' ');
            }
            else
            {
                str = str.PadRight(HMINode.DisplayCharacters * 2, ' ');
            }
            
            return str;
        }

        public virtual string DisplayStringFilled()
        {
            return DisplayStringPadded();
        }

        /// <summary>
        /// Orders nodes by Name with String.Compare. Any object that is not a BaseNode compares as
        /// equal.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is BaseNode)
            {
                return String.Compare(this.Name, ((BaseNode)obj).Name);
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Walks the subtree depth-first and sets each child's Parent to the node that lists it.
        /// </summary>
        public static void LinkParent(BaseNode node)
        {
            foreach (BaseNode nd in node.Nodes)
            {
                nd.Parent = (node);
                LinkParent(nd);
            }
        }

        /// <summary>
        /// Clone this instance.
        /// </summary>
        public virtual object Clone()
        {
            // A serialize and deserialize round trip gives a separate copy of the node and its
            // children. The copy's ID is reset to 0, and LinkParent rebuilds the Parent links
            // inside the copied subtree. The root copy keeps whatever Parent the deserializer gave
            // it.
            MemoryStream ms = new MemoryStream();
            BinarySerializer bs = new BinarySerializer();
            bs.Serialize(ms, this);
            ms.Position = 0;
            BaseNode node = (BaseNode)bs.Deserialize(ms);
            node.ID = 0;
            LinkParent(node);
            ms.Close();
            return node;
        }

        /// <summary>
        /// Adds the number of all descendants, not counting this node. Example: two children, one
        /// of which has three children, adds 5. With cancelsyncro it clears Syncronized and
        /// SyncronizedNode on this node and on every descendant.
        /// </summary>
        internal void TotalChilds(ref int count, bool cancelsyncro)
        {
            if (cancelsyncro)
            {
                Syncronized = false;
                SyncronizedNode = null;
            }
            count += this.Nodes.Count;

            foreach (BaseNode node in Nodes)
            {
                node.TotalChilds(ref count, cancelsyncro);
            }
        }
    }
}
