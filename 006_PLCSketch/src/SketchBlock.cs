/*
 * Turns HMI node trees into display group nodes, copies a pin's engineering data into HMI nodes
 * and panel variables, sizes pins (including custom structure types) and turns each pin's textual
 * address into an absolute numeric address. GenerateNodeforDisplay depends on the virtual
 * GenerateHMINode, whose default returns null, and converts its tree with the recursive
 * CopyFromHMINode. FillAbsoluteAddress makes two passes over Pins: first memory and shared areas,
 * then physical and extended I/O areas. A third loop then pushes every connected pin's
 * AbsoluteAddress and Bit through its connection tree with FillAbsoluteAddressByPin. The later
 * passes only read state the earlier ones wrote.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Management;
using Microsoft.Win32;
using CalvoRix.Lib;

using SelriVo.Runtime;
using System.ServiceModel;
using LorleLor.Serialization;


using RalroVio.Controls;
using SelriVo.Designer;

using SelriVo.IO;


namespace PLCSketch
{
	/// <summary>
	/// Block subclass whose virtual members (GenerateHMINode, GenerateNodeforDisplay,
	/// FillAbsoluteAddress and the two cfg-buffer hooks) have default bodies here that a subclass
	/// may replace.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class SketchBlock : Block
	{
        /// <summary>
        /// Protected flag set to false by the constructor; nothing else in this class reads or
        /// writes it.
        /// </summary>
        protected bool EUHMIParsed;

        public SketchBlock()
            : base()
        {
            EUHMIParsed = false;
        }

        /// <summary>
        /// Looks the structure up in the global App.CurrentProject rather than the diagram's own
        /// project (compare GetByteLen), and returns 0 for an unknown name instead of failing.
        /// </summary>
        public override int GetStructureLen(string structname)
        {
            StructType st = App.CurrentProject.GetStructure(structname);
            if (st != null)
                return st.Len();
            return 0;
        }
        /// <summary>
        /// Default builds no tree, so GenerateNodeforDisplay returns null for a block that does not
        /// override this.
        /// </summary>
        public virtual HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            return null;
        }

        /// <summary>
        /// Always asks for the non-page, DISPLAY-export tree; a null tree yields null rather than
        /// an empty group.
        /// </summary>
        public virtual GroupNode GenerateNodeforDisplay(PLC plc)
        {
            HMINodeGroup hmigroup = this.GenerateHMINode(plc, false, HMI.ExportTypes.DISPLAY);
            if(hmigroup==null)
                return null;
            return CopyFromHMINode(hmigroup);
        }

        /// <summary>
        /// Recursive copy: HMINodeGroup children become nested GroupNodes. Analog and digital
        /// children become VariablesNodes, each holding exactly one PanelVariable. Child types
        /// other than these three are dropped without notice.
        /// </summary>
        private GroupNode CopyFromHMINode(HMINodeGroup hmigroup)
        {
            GroupNode node=new GroupNode(hmigroup.Name);
            node.String = hmigroup.DisplayString;
            node.Remark = hmigroup.Remark;
            // Every copied group gets the same item-list view and access level 0, whatever the
            // source group had.
            node.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            node.Export = hmigroup.Export;
            node.AccessLevel = 0;
            // Numeric cast, so it relies on the two category enums sharing the same underlying
            // values.
            node.Category = (BaseNode.Categories)hmigroup.Category;
            foreach (HMINode child in hmigroup.Nodes)
            {
                if (child is HMINodeGroup)
                {
                    GroupNode childgroup = CopyFromHMINode((HMINodeGroup)child);
                    node.AddNode(childgroup);
                }
                else if (child is HMIAnalogNode)
                {
                    HMIAnalogNode orinode = (HMIAnalogNode)child;
                    // The PanelVariable is added before its fields are set; the list holds the
                    // object itself, so the later assignments still show up through
                    // varnode.Variables.
                    VariablesNode varnode = new VariablesNode();
                    PanelVariable pv = new PanelVariable();
                    varnode.Variables.Add(pv);
                    varnode.ID = orinode.HMIID;
                    pv.Code = orinode.Code;
                    pv.Address = orinode.Address;
                    pv.EU = orinode.EU;
                    pv.Digits = orinode.Digits;
                    // Any access right other than READABLE is stored as 2 and READABLE as 1, both
                    // cast into HMI.AccessRights by number.
                    pv.AccessRights = (HMI.AccessRights)((orinode.AccessRights == HMI.AccessRights.READABLE) ? 1 : 2);
                    pv.Formula = orinode.Formula;
                    pv.RightAlign = orinode.RightAlign;
                    pv.ModifyByReset = orinode.ModifyByReset;
                    pv.StartData = orinode.StartData1;
                    pv.Type = orinode.Type;
                    pv.Len = orinode.Len;
                    pv.MinValue = orinode.MinValue;
                    pv.MaxValue = orinode.MaxValue;
                    pv.Protocol = OperatorPanel.Protocols.EZ80;
                    
                    varnode.Name = orinode.Name;
                    varnode.String = orinode.DisplayString;
                    varnode.Remark = orinode.Remark;
                    // Read-only variables get access level 0, anything writable 1, mirroring the
                    // 1/2 split above.
                    if (orinode.AccessRights == HMI.AccessRights.READABLE)
                    {
                        varnode.AccessLevel = 0;
                    }
                    else
                    {
                        varnode.AccessLevel = 1;
                    }
                    // Overwrites the StartData copied from StartData1 above, so the source value
                    // is discarded. It becomes 24 minus the length of the type's standard EU
                    // string; for example, a 5-character string gives 19.
                    string tmp=pv.GetStandardEUDisplayString(pv.Type);
                    pv.StartData = 24 - tmp.Length;
                    node.AddNode(varnode);
                }
                else if (child is HMIDigitalNode)
                {
                    // Same conversion as the analog branch, but it carries Bit, ZeroText and
                    // OneText instead of EU, Digits, Formula and the min/max range.
                    HMIDigitalNode orinode = (HMIDigitalNode)child;
                    VariablesNode varnode = new VariablesNode();
                    PanelVariable pv = new PanelVariable();
                    varnode.Variables.Add(pv);
                    varnode.ID = orinode.HMIID;
                    pv.Code = orinode.Code;
                    pv.Address = orinode.Address;
                    pv.AccessRights = (HMI.AccessRights)((orinode.AccessRights == HMI.AccessRights.READABLE) ? 1 : 2);
                    pv.RightAlign = orinode.RightAlign;
                    pv.ModifyByReset = orinode.ModifyByReset;
                    pv.StartData = orinode.StartData1;
                    pv.Type = orinode.Type;
                    pv.Len = orinode.Len;
                    pv.Bit = orinode.Bit;
                    pv.ZeroText = orinode.ZeroText;
                    pv.OneText = orinode.OneText;
                    pv.Protocol = OperatorPanel.Protocols.EZ80;

                    varnode.Name = orinode.Name;
                    varnode.String = orinode.DisplayString;
                    varnode.Remark = orinode.Remark;
                    if (orinode.AccessRights == HMI.AccessRights.READABLE)
                    {
                        varnode.AccessLevel = 0;
                    }
                    else
                    {
                        varnode.AccessLevel = 1;
                    }
                    // The digital branch also recomputes StartData from the type's standard EU
                    // string, even though no EU is copied for digital nodes.
                    string tmp = pv.GetStandardEUDisplayString(pv.Type);
                    pv.StartData = 24 - tmp.Length;
                    node.AddNode(varnode);
                }   
            }
            return node;
        }




		/// <summary>
		/// Copies a pin's analog description into an HMI node. Len comes from the Pin.TypeLen
		/// table, indexed by the type's integer value. CanonicalType starts as the pin type and is
		/// switched to MISC when a formula is present.
		/// </summary>
		public void FillAnalogNode(ref HMIAnalogNode node,ref Pin pin)
		{
			node.Type=pin.Type;
			node.CanonicalType=pin.Type;
			node.Len=Pin.TypeLen[(int)node.Type];
			node.Address=pin.AbsoluteAddress;
			node.EU=pin.EU;
			node.MinValue=pin.MinValue;
			node.MaxValue=pin.MaxValue;
			node.Formula=pin.Formula;
            node.InvFormula = pin.InvFormula;
            node.Digits=pin.Digits;
            node.Deadband = pin.Deadband;
            // A null Formula also differs from "", so it too forces CanonicalType to MISC.
            if (node.Formula != "")
                node.CanonicalType = Pin.Types.MISC;
		}

		/// <summary>
		/// Digital nodes always get length 1 whatever the pin's type; the byte and bit position
		/// come from the pin's resolved address.
		/// </summary>
		public void FillDigitalNode(ref HMIDigitalNode node, ref Pin pin)
		{
			node.Type=pin.Type;
			node.Len=1;//Bit
			node.CanonicalType=pin.Type;
			node.Address=pin.AbsoluteAddress;
			node.Bit=pin.Bit;
			node.ZeroText=pin.ZeroText;
			node.OneText=pin.OneText;
		}
		/// <summary>
		/// Panel-variable counterpart of the digital filler; it sets no CanonicalType.
		/// </summary>
		public void FillDigitalNode(ref PanelVariable pv, ref Pin pin)
		{
			pv.Type=pin.Type;
			pv.Len=1;//Bit
			pv.Address=pin.AbsoluteAddress;
			pv.Bit=pin.Bit;
			pv.ZeroText=pin.ZeroText;
			pv.OneText=pin.OneText;
		}

		/// <summary>
		/// Panel-variable counterpart of FillAnalogNode: it copies no InvFormula or Deadband and
		/// sets no CanonicalType, so the MISC switch does not happen here.
		/// </summary>
		public void FillAnalogNode(ref PanelVariable pv,ref Pin pin)
		{
			pv.Type=pin.Type;
			pv.Len=Pin.TypeLen[(int)pv.Type];
			pv.Address=pin.AbsoluteAddress;
			pv.EU=pin.EU;
			pv.MinValue=pin.MinValue;
			pv.MaxValue=pin.MaxValue;
			pv.Formula=pin.Formula;
			pv.Digits=pin.Digits;
		}

        /// <summary>
        /// Copies engineering data only when the source has an EU, Formula or InvFormula; otherwise
        /// the destination stays as it is. When the destination belongs to a VariableBlock drawn in
        /// an FBDProgram, the same values are also written to the Variable with that ID. The
        /// variable is looked up in the program first, then in its PLC.
        /// </summary>
        public static void FillPinByPin(Pin pindest, Pin pinsrc)
        {

            if (pinsrc.EU != "" || pinsrc.Formula != "" || pinsrc.InvFormula != "")
            {
                pindest.EU = pinsrc.EU;
                pindest.MinValue = pinsrc.MinValue;
                pindest.MaxValue = pinsrc.MaxValue;
                pindest.Formula = pinsrc.Formula;
                pindest.InvFormula = pinsrc.InvFormula;
                pindest.Digits = pinsrc.Digits;
                pindest.Deadband = pinsrc.Deadband;
                if (pindest.Parent is VariableBlock && pindest.Parent.Diagram.Parent is FBDProgram)
                {
                    Variable v = (pindest.Parent.Diagram.Parent as FBDProgram).GetVariableByID((pindest.Parent as VariableBlock).VariableID);
                    if (v == null)
                        v = ((pindest.Parent.Diagram.Parent as FBDProgram).PLC).GetVariableByID((pindest.Parent as VariableBlock).VariableID);
                    // IOVariables are left unchanged even when found; only the pin itself receives
                    // the values.
                    if (v != null && !(v is IOVariable))
                    {
                        v.EU = pinsrc.EU;
                        v.MinValue = pinsrc.MinValue;
                        v.MaxValue = pinsrc.MaxValue;
                        v.Formula = pinsrc.Formula;
                        v.InvFormula = pinsrc.InvFormula;
                        v.Digits = pinsrc.Digits;
                        v.Deadband = pinsrc.Deadband;
                    }
                }
            }
        }


		/// <summary>
		/// Case-insensitive match on the pin text through ToUpper; the first match wins, and null
		/// means no pin has that name.
		/// </summary>
		public Pin GetPin(string pinname)
		{
			foreach(Pin pin in Pins)
			{
				if(pin.Text.ToUpper()==pinname.ToUpper())
				{
					return pin;
				}
			}
			return null;
		}

		/// <summary>
		/// Size in bytes of a pin. Custom types, detected by the CUST bit mask, are sized from the
		/// project's structure table; all other types use pin.ByteLen. A custom array multiplies
		/// the structure length by pin.Len: a 6-byte structure with Len 4 gives 24. An unknown
		/// structure or a missing project gives 0.
		/// </summary>
		public int GetByteLen(Pin pin)
		{
			if(((int)pin.Type &(int)Pin.Types.CUST ) == (int)Pin.Types.CUST )
			{
				Project proj = null;
				if (Diagram.Parent is Program)
				{
                    proj=((Program)Diagram.Parent).PLC.Project;
				}
				else
				{
					// The diagram's parent may itself be a nested diagram, so the loop climbs
					// Parent links, casting each step to Diagram, until it reaches a Program.
					object objprog = Diagram.Parent;
					while (objprog != null)
					{
						if(objprog is Program)
							break;
						objprog = ((Diagram)objprog).Parent;
					}
					proj = ((Program)objprog).PLC.Project;
				}

				if(proj!=null)
				{
					StructType st= proj.GetStructure(pin.StructureName);
					// Tested after CUST; the whole CUST_ARRAY bit pattern must be set for the
					// value to count as an array.
					if(((int)pin.Type & (int)Pin.Types.CUST_ARRAY) ==(int)Pin.Types.CUST_ARRAY)
					{
						if(st!=null)
							return st.Len()*pin.Len;//array
						else
							return 0;
					}
					else
					{
						if(st!=null)
							return st.Len();//structure
						else
							return 0;
					}
				}
				else
					return 0;
			}
			else
				return pin.ByteLen;
		}


        /// <summary>
        /// Same computation as GetByteLen, with the array product written as pin.Len * st.Len();
        /// the results are equal.
        /// </summary>
        public int GetByteLenForDebug(Pin pin)
        {
            if (((int)pin.Type & (int)Pin.Types.CUST) == (int)Pin.Types.CUST)
            {
                Project proj = null;
                if (Diagram.Parent is Program)
                {
                    proj = ((Program)Diagram.Parent).PLC.Project;
                }
                else
                {
                    object objprog = Diagram.Parent;
                    while (objprog != null)
                    {
                        if (objprog is Program)
                            break;
                        objprog = ((Diagram)objprog).Parent;
                    }
                    proj = ((Program)objprog).PLC.Project;
                }

                if (proj != null)
                {
                    StructType st = proj.GetStructure(pin.StructureName);
                    if (((int)pin.Type & (int)Pin.Types.CUST_ARRAY) == (int)Pin.Types.CUST_ARRAY)
                    {
                        if (st != null)
                            return pin.Len * st.Len();//array
                        else
                            return 0;
                    }
                    else
                    {
                        if (st != null)
                            return st.Len();//structure
                        else
                            return 0;
                    }
                }
                else
                    return 0;
            }
            else
            {
                return pin.ByteLen;
            }
        }


		/// <summary>
		/// Resolves every allocated pin's textual Address into AbsoluteAddress, and Bit for bit
		/// pins. Each area-prefix table is paired by index with a table of base addresses. The
		/// first matching prefix wins, and the inner loops stop at the first match. Pins whose
		/// prefix matches nothing keep their previous AbsoluteAddress.
		/// </summary>
		public virtual void FillAbsoluteAddress(PLC plc, ref ArrayList modules)
		{
			int dim;
            int sharedoffset = 0;

			string code;
			string offset;

			// First-pass word areas; areaarray[i] pairs with addressarray[i]. MTX and MRX share
			// the VTX and VRX bases.
			string [] areaarray = new string [9] {	"VM",	   
													"VV",	   
													"NVV",	   
													"CV",	   
													"SV",
													"VTX",	   
													"VRX", 
                                                    "MTX",
                                                    "MRX"};    
			int [] addressarray = new int [11] {	plc.VMArea.Address,		 
													plc.VVArea.Address,		  
													plc.NVVArea.Address,		  
													plc.CVArea.Address,		  
													plc.SVArea.Address,		  
													plc.XTXAREA_ADDRESS,		  
													plc.XRXAREA_ADDRESS,
                                                    plc.XTXAREA_ADDRESS,		  
													plc.XRXAREA_ADDRESS,
                                                    plc.XTXAREA_ADDRESS,		  
													plc.XRXAREA_ADDRESS
                                                    };    
			// First-pass bit areas, paired by index with addressbitarray.
			string [] areabitarray = new string [10] {"VMB",		   
													"VVB",		   
													"NVVB",		   
													"CVB",		   
													"SVB",
													"EV", 
													"VBRX",
                                                    "VBTX",
                                                    "MBTX",
                                                    "MBRX"};    
			int [] addressbitarray = new int [10] {		plc.VMBitArea.Address,		    
														plc.VVBitArea.Address,		    
														plc.NVVBitArea.Address,		    
														plc.CVBitArea.Address,		    
														plc.SVBitArea.Address,		    
														plc.ALARMSAREA_ADDRESS,	
														plc.XRXBITAREA_ADDRESS,
                                                        plc.XTXBITAREA_ADDRESS,
                                                        plc.XTXAREA_ADDRESS,
                                                        plc.XRXAREA_ADDRESS
                                                        };    

			foreach(Pin pin in Pins)
			{
				if (pin.Allocated)
				{
					// "VI." addresses carry a hexadecimal offset used as the absolute address
					// itself: "VI.1A" gives 26. The connection is updated at once.
					if (pin.Address.Length>=3 && pin.Address.Substring(0,3)=="VI.")
					{
						Console.WriteLine(pin.Address);
						Console.WriteLine(pin.Bit);
						offset=pin.Address.Substring("VI".Length+1,pin.Address.Length-"VI".Length-1);
						pin.AbsoluteAddress=Convert.ToInt32(offset,16);//Hexadecimal
	
						if(pin.Connection!=null)
							FillAbsoluteAddressByPin(pin.Connection,pin);
					}
					else if(pin.Type!=Pin.Types.BIT)
					{
						for(int i=0;i<areaarray.Length;i++)
						{
							code=areaarray[i];
							dim=code.Length;								
							// This pass does not check for a separator; it skips exactly one
							// character after the prefix. "VV.12" gives VVArea.Address + 12, with
							// the offset read as decimal.
							if (pin.Address.Length>dim && pin.Address.Substring(0,dim)==code)
							{
								// Only a SharedVariableBlock whose shared variable is found gets
								// an address; otherwise the break leaves the pin unresolved.
								if(code=="SV")
								{
									SharedMemoryVariable sv=null;
									if(!(this is SharedVariableBlock))
										break;
									sv=plc.Project.GetSharedVariableByID((this as SharedVariableBlock).VariableID);
									if(sv==null)
										break;

									// The shared offset selects a slot in the shared area. The
									// pin's own PLC uses slot 0 and the master PLC slot 1. Any
									// other source uses (Source - SharedAreaFirstPLC + 2) slots.
									// With SlotSize 100, FirstPLC 3 and Source 5, the offset is
									// 400, so "SV.8" gives SVArea + 400 + 8.
									if (sv.Source == plc.Code)
									{
										sharedoffset = 0;
									}
									else if(sv.Source!=plc.Code &&
											 sv.Source == plc.Project.CompilerSettings.MasterPLCCode)
									{
										sharedoffset = plc.Project.CompilerSettings.SharedAreaSlotSize;
									}
									else 
									{
										sharedoffset = (sv.Source - plc.Project.CompilerSettings.SharedAreaFirstPLC + 2) * plc.Project.CompilerSettings.SharedAreaSlotSize;
									}

									offset=pin.Address.Substring(dim+1);
									pin.AbsoluteAddress = addressarray[i] + sharedoffset + Convert.ToInt32(offset);

									if(pin.Connection!=null)
										FillAbsoluteAddressByPin(pin.Connection,pin);
									break;
								}
								offset=pin.Address.Substring(dim+1);
								pin.AbsoluteAddress=addressarray[i]+Convert.ToInt32(offset);

								break;
							}
						}
					}
					else
					{
						for(int i=0;i<areabitarray.Length;i++)
						{
							code=areabitarray[i];
							dim=code.Length;								
							if (pin.Address.Length>dim && pin.Address.Substring(0,dim)==code)
							{
								// Bit addresses have the form PREFIX.byte.bit. In "VMB.10.3", dim
								// is 3 and index is 4. The next dot is at 6, so dotpos is 5 and
								// the byte offset is "10". Bit 3 comes from the last character, so
								// only single-digit bit numbers are read correctly.
								int index = dim+1;
								int dotpos = pin.Address.IndexOf(".",dim+1)-1;
                                offset = pin.Address.Substring(index, dotpos - index + 1);
                                // Shared bit variables use the same slot offset rules as the SV
                                // word case above.
                                if (code == "SVB")
                                {
                                    SharedMemoryVariable sv = null;
                                    if (!(this is SharedVariableBlock))
                                        break;
                                    sv = plc.Project.GetSharedVariableByID((this as SharedVariableBlock).VariableID);
                                    if (sv == null)
                                        break;

                                    if (sv.Source == plc.Code)
                                    {
                                        sharedoffset = 0;
                                    }
                                    else if (sv.Source != plc.Code &&
                                             sv.Source == plc.Project.CompilerSettings.MasterPLCCode)
                                    {
                                        sharedoffset = plc.Project.CompilerSettings.SharedAreaSlotSize;
                                    }
                                    else
                                    {
                                        sharedoffset = (sv.Source - plc.Project.CompilerSettings.SharedAreaFirstPLC + 2) * plc.Project.CompilerSettings.SharedAreaSlotSize;
                                    }

                                    pin.AbsoluteAddress = addressbitarray[i] + sharedoffset + Convert.ToInt32(offset);
                                    pin.Bit = Convert.ToByte(pin.Address.Substring(pin.Address.Length - 1, 1));

                                    if (pin.Connection != null)
                                        FillAbsoluteAddressByPin(pin.Connection, pin);
                                    break;
                                }

                                pin.AbsoluteAddress=addressbitarray[i]+Convert.ToInt32(offset);
								pin.Bit=Convert.ToByte(pin.Address.Substring(pin.Address.Length-1,1));
								break;
							}
						}
					}
				}
			}
			

			// Second-pass tables for I/O areas. AOMa, and DOMa below, pair with base 0, so outside
			// the DDCCompact branches their address is just the computed offset.
			areaarray = new string [7] {	
				"AI",	   
				"ADC",
				"AO",	   
				"AOM",
			    "XI",
                "XO", 
                "AOMa" };    
			addressarray=new int [7] {
				plc.AIEUAREA_ADDRESS,
				plc.AIBINAREA_ADDRESS,
				plc.AOAREA_ADDRESS,
				plc.AOBAREA_ADDRESS,
				plc.XIAREA_ADDRESS,
				plc.XOAREA_ADDRESS,
                0 };    
			
			areabitarray=new string [13] { "AI",
							  "ADC",
							  "AO",
							  "AOM",
							  "SWAO",
							  "DO",   
						      "DI",
							  "SWDO",
							  "DOM",
							  "AOD",
							  "XDI",
							  "XDO", 
                              "DOMa"
						      };    
			
			addressbitarray=new int [13] {
				plc.AIEUAREA_ADDRESS,
				plc.AIBINAREA_ADDRESS,
				plc.AODIGITALAREA_ADDRESS,
				plc.AOBDIGITALAREA_ADDRESS,
				plc.AOSWAREA_ADDRESS,
				plc.DOAREA_ADDRESS,
				plc.DIAREA_ADDRESS,
				plc.DOSWAREA_ADDRESS,
				plc.DOBAREA_ADDRESS,
				plc.AODIGITALAREA_ADDRESS,
				plc.XDIAREA_ADDRESS,
				plc.XDOAREA_ADDRESS ,
                0 
				};    
			// Here the prefix must be followed directly by '.', which keeps "AOM.3" from matching
			// "AO". Word I/O indexes are 1-based and scaled by pin.ByteLen: "AI.3" with ByteLen 4
			// gives AIEUAREA_ADDRESS + 8.
			foreach(Pin pin in Pins)
			{
				if (pin.Allocated)
				{
					if(pin.Type!=Pin.Types.BIT)
					{
						for(int i=0;i<areaarray.Length;i++)
						{
							code=areaarray[i];
							dim=code.Length;
							if (pin.Address.Length>dim && (pin.Address[dim] == '.') && pin.Address.Substring(0,dim)==code)
							{
                                // On a DDCCompact the first board, cast to SmartBoard, gives the
                                // count of on-board ADCs or DACs. Indexes up to that count map
                                // into that PLC's internal areas, and higher ones into the
                                // external base. XI and XO skip this block and use the generic
                                // formula below.
                                if (plc is DDCCompact)
                                {
                                    if (code == "AI" || code == "ADC" || code == "AO" || code == "AOM" || code == "AOMa")
                                    {
                                        int internalcount = 0;
                                        // AOMa leaves internalcount at 0, so any positive index
                                        // fails the internal test and lands in the AOMa branch,
                                        // which always uses the internal AO area.
                                        if (code == "ADC" || code == "AI")
                                            internalcount = ((plc.Boards.boardslist[0] as SmartBoard).ADCs.Count);
                                        else if (code == "AO" || code == "AOM")
                                            internalcount = ((plc.Boards.boardslist[0] as SmartBoard).DACs.Count);

                                        offset = pin.Address.Substring(dim + 1);
                                        if ((plc.Boards.Count >= 1) && (Convert.ToInt32(offset) <= internalcount))//internal analog or internal digital
                                        {
                                            if (code == "ADC")
                                            {
                                                pin.AbsoluteAddress = ((plc as DDCCompact).INTERNAL_AIBINAREA_ADDRESS +
                                                                      (Convert.ToInt32(offset)-1) * (pin.ByteLen));

                                            }
                                            else if (code == "AI")
                                            {
                                                pin.AbsoluteAddress = ((plc as DDCCompact).INTERNAL_AIEUAREA_ADDRESS +
                                                                     (Convert.ToInt32(offset)-1)  * (pin.ByteLen));

                                            }
                                            else if (code == "AO")
                                            {
                                                // A special first board moves internal AO pins to
                                                // the separate INTERNAL_AOSPECAREA_ADDRESS area.
                                                if ((plc.Boards.boardslist[0] as SmartBoard).IsSpecial)
                                                    pin.AbsoluteAddress = ((plc as DDCCompact).INTERNAL_AOSPECAREA_ADDRESS +
                                                                          (Convert.ToInt32(offset)-1)  * (pin.ByteLen));
                                                else
                                                    pin.AbsoluteAddress = ((plc as DDCCompact).INTERNAL_AOAREA_ADDRESS +
                                                                          (Convert.ToInt32(offset)-1) * (pin.ByteLen));

                                            }
                                            else if (code == "AOM")
                                            {
                                                pin.AbsoluteAddress = ((plc as DDCCompact).INTERNAL_AOBAREA_ADDRESS +
                                                                     (Convert.ToInt32(offset)-1)  * (pin.ByteLen));

                                            }
                                            break;
                                        }
                                        else if (code == "AOMa")
                                        {
                                            pin.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOAREA_ADDRESS +
                                                                  (Convert.ToInt32(offset) - 1) * (pin.ByteLen);
                                            break;
                                        }
                                        else//external analog
                                        {
                                            // The external analog index is not reduced by
                                            // internalcount: with 4 internal ADCs, "AI.6" gives
                                            // AIEUAREA_ADDRESS + 5 * ByteLen.
                                            pin.AbsoluteAddress = addressarray[i] + (Convert.ToInt32(offset) - 1) * (pin.ByteLen);
                                            break;
                                        }                                     
                                    }
                                }

                                // Generic word I/O: the 1-based index is scaled by ByteLen from
                                // the paired base.
                                offset=pin.Address.Substring(dim+1);
								pin.AbsoluteAddress=addressarray[i]+ (Convert.ToInt32(offset)-1) * (pin.ByteLen);
								break;
							}
						}
					}
					else
					{
						for(int i=0;i<areabitarray.Length;i++)
						{
							code=areabitarray[i];
							dim=code.Length;
							if (pin.Address.Length>dim && (pin.Address[dim] == '.') && pin.Address.Substring(0,dim)==code)
							{
                                // AI and ADC bit pins add the index unscaled to the base and
                                // always get bit 6, whatever the address says.
                                if (code == "AI" || code == "ADC")
                                {
                                    offset = pin.Address.Substring(dim + 1);
                                    pin.AbsoluteAddress = addressbitarray[i] + Convert.ToInt32(offset);
                                    pin.Bit = 0x06;
                                    break;
                                }

                                if (plc is DDCCompact)
                                {
                                    // Internal DDCCompact digital points are packed eight per byte
                                    // from a 1-based index. "DI.11" gives index 10, so byte 1 and
                                    // bit 2, at INTERNAL_DIAREA_ADDRESS + 1. DOMa leaves
                                    // internalcount at 0 and always uses the internal DO area.
                                    if (code == "DI" || code == "DO" || code == "DOMa")
                                    {
                                        offset = pin.Address.Substring(dim + 1);
                                        int bitpos;
                                        int bytepos;

                                        int internalcount = 0;
                                        if (code == "DI")
                                            internalcount = (plc.Boards.boardslist[0] as SmartBoard).DIs.Count;
                                        else if (code == "DO")
                                            internalcount = (plc.Boards.boardslist[0] as SmartBoard).DOs.Count;

                                        if ((plc.Boards.Count >= 1) && (Convert.ToInt32(offset) <= internalcount))//internal analog or internal digital
                                        {
                                            {
                                                bitpos = (Convert.ToInt32(offset) - 1) % 8;
                                                bytepos = (Convert.ToInt32(offset) - 1) / 8;

                                                if (code == "DI")
                                                {                                                    
                                                    pin.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DIAREA_ADDRESS + bytepos;
                                                }
                                                else if (code == "DO")
                                                {
                                                    // A special first board moves internal DO pins to
                                                    // INTERNAL_DOSPECAREA_ADDRESS.
                                                    if ((plc.Boards.boardslist[0] as SmartBoard).IsSpecial)
                                                        pin.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOSPECAREA_ADDRESS + bytepos;
                                                    else
                                                        pin.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS + bytepos;
                                                }
                                            }
                                        }
                                        else if (code == "DOMa")
                                        {
                                            bitpos = (Convert.ToInt32(offset) - 1) % 8;
                                            bytepos = (Convert.ToInt32(offset) - 1) / 8;
                                            pin.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS + bytepos;
                                        }
                                        else//external digital
                                        {
                                            // External digital indexes are counted after the
                                            // internal ones. With 8 internal DOs, "DO.11" gives 11
                                            // - 1 - 8 = 2, so byte 0 and bit 2 of DOAREA_ADDRESS.
                                            bitpos = (Convert.ToInt32(offset) - 1 - internalcount) % 8;
                                            bytepos = (Convert.ToInt32(offset) - 1 - internalcount) / 8;
                                            pin.AbsoluteAddress = addressbitarray[i] + bytepos;
                                        }

                                        pin.Bit = (byte)bitpos;
                                        break;
                                    }
                                }

                                // Other packed bit areas, and DI and DO on a non-DDCCompact PLC,
                                // use the 1-based index without subtracting internal points.
                                // "DO.9" gives byte 1 and bit 0.
                                if (code == "AOM" || code == "SWAO" || code == "DI" || code == "DO" || code == "SWDO" || code == "DOM" || code == "AOD"
                                    || code == "XDI" || code == "XDO")
                                {                                    
                                    offset = pin.Address.Substring(dim + 1);
                                    int bitpos = (Convert.ToInt32(offset) - 1) % 8;
                                    int bytepos = (Convert.ToInt32(offset) - 1) / 8;

                                    pin.AbsoluteAddress = addressbitarray[i] + bytepos;
                                    pin.Bit = (byte)bitpos;
                                    break;
                                }
                                // Remaining codes (AO, and DOMa outside DDCCompact) use the
                                // PREFIX.byte.bit form: "AO.5.2" gives base + 5 and bit 2.
                                offset=pin.Address.Substring(dim+1,pin.Address.IndexOf(".",dim+1) - dim - 1);
								pin.AbsoluteAddress=addressbitarray[i]+Convert.ToInt32(offset);
								pin.Bit=Convert.ToByte(pin.Address.Substring(pin.Address.Length-1,1));
								break;
							}
						}
					}
				}
			}

			// Runs after both passes, so each connection tree gets the pin's final address and
			// bit. Pins whose address was never resolved still pass on their current values.
			foreach(Pin pin in Pins)
			{
				if(pin.Connection!=null)
				{
					FillAbsoluteAddressByPin(pin.Connection,pin);
				}
			}
		}

		/// <summary>
		/// Recursively copies the pin's address and bit to both ends of the connection and of every
		/// nested connection. If the source pin is one of those ends, it is written with its own
		/// values.
		/// </summary>
		protected void FillAbsoluteAddressByPin(Connection c,Pin p)
		{
			if(c.StartPin!=null)
			{
				c.StartPin.AbsoluteAddress=p.AbsoluteAddress;
				c.StartPin.Bit=p.Bit;
			}
			if(c.EndPin!=null)
			{
				c.EndPin.AbsoluteAddress=p.AbsoluteAddress;
				c.EndPin.Bit=p.Bit;
			}
			if(c.Connections.Count>0)
			{
				foreach(Connection cc in c.Connections)
				{
					FillAbsoluteAddressByPin(cc,p);
				}
			}
		}


        /// <summary>
        /// Empty default, so the call does nothing for a block that does not override it.
        /// </summary>
        public virtual void AnalyzePinAndFillCfgBuffer()
        {
        }

        /// <summary>
        /// Empty default like the hook above; by its name it runs after compilation, though nothing
        /// in this class calls either hook.
        /// </summary>
        public virtual void AnalyzePinAndFillCfgBufferPostCompile()
        {
        }


	}
}
