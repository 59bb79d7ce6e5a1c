/*
 * Builds the operator display tree and the HMI node groups for one PLC from its board I/O lists
 * (ADCs, DACs, DIs, DOs), its alarm variables and the variables of the programs passed in. Each
 * Generate method adds nodes to a group the caller supplies and reads shared PLC state: Boards,
 * Variables, UniqueID, Code and the alarm trace area constants. Most nodes get UniqueID as PLC
 * code and a block code made of a fixed base per kind plus a running index. The display and HMI
 * methods for the same kind use the same base, so the two outputs give one I/O point or alarm the
 * same block code. Alarm trace addresses advance by RS485_MESSAGE_LEN per alarm, in Variables
 * order, in both GenerateAlarmsforDisplay and GenerateHMIGetAlarmsTrace.
 */
using System;
using System.Collections;
using SelriVo.Designer;
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{

	#region PLC
	public partial class PLC : ICloneable, IComparable
	{
		/// <summary>
		/// Adds one display node per AlarmVariable to group and builds a separate log group with
		/// one page per alarm, each page showing two trace records read from the alarm trace area.
		/// The log group is added to group only after the loop, so it comes after every alarm node.
		/// </summary>
		public void GenerateAlarmsforDisplay (ref GroupNode group)
		{
			// index counts alarms, not generated nodes, so it still advances when an alarm yields
			// no node, and later alarms keep their block codes.
			int index = 0;
			// begaddress moves through the trace area one RS485_MESSAGE_LEN record per alarm,
			// giving the same addresses that GenerateHMIGetAlarmsTrace computes from the alarm's
			// position.
			int begaddress = ALARMSTRACEAREA_ADDRESS;
			
			GroupNode metagroup = new GroupNode (App.Resources.GetString ("STRING_DISPLAYALARMSLOG_GROUP"));
			metagroup.InternalDisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;		
			foreach (Variable variable in Variables)
			{
				if (variable is AlarmVariable)
				{
					// Incremented before use, so the first alarm gets block code 8393744 + 1, the
					// same code GenerateHMIGetAlarms gives it.
					index++;

					VariablesNode node = variable.GenerateDisplayNode (this);
					if (node != null)
					{
						BaseNode.Panel_SetBlockCode (ref node.ID, 8393744 + index);
						node.Category = BaseNode.Categories.ALARM;
						node.AccessLevel = 1;
						// Export is set only when the alarm has a remark. The first variable of
						// the node then becomes the alarm flag, shown as ALARM or underscores and
						// marked ModifyByReset. Both casts need that variable to be a
						// PanelVariable.
						node.Export = node.Remark != "";
						((PanelVariable)(node.Variables[0])).EnterMode = true;
                        ((PanelVariable)(node.Variables[0])).OneText = "ALARM";
                        ((PanelVariable)(node.Variables[0])).ZeroText = "_____";
						
						(node.Variables[0] as PanelVariable).ModifyByReset = true;
						group.AddNode (node);
						
						// The trace page uses the alarm node's text as its title; for a node named
						// X the page is TraceX and its log node TraceLogX.
						GroupNode tracegroup = new GroupNode (node.String);
						tracegroup.Name = "Trace" + node.Name;
						tracegroup.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
						metagroup.AddNode (tracegroup);
						
						VariablesNode tracenode = new VariablesNode ();
						tracenode.Name = "TraceLog" + node.Name;
						tracenode.Export = node.Remark != "";
						// The log node gets the PLC code and block code 8650752 + index, so it
						// shares its offset with the alarm node's block code.
						BaseNode.Panel_SetPLCCode (ref tracenode.ID, UniqueID);
						BaseNode.Panel_SetBlockCode (ref tracenode.ID, 8650752 + index);
						tracegroup.Export = node.Export;
						tracegroup.AddNode (tracenode);
						
						// Two state/time pairs, one per trace record, both read from this alarm's
						// slot in the trace area.
						PanelVariable state1 = new PanelVariable ();
						PanelVariable state2 = new PanelVariable ();
						PanelVariable time1 = new PanelVariable ();
						PanelVariable time2 = new PanelVariable ();
						
						tracenode.String = "1:                      2:";
						// The second pair's StartData values equal the first pair's plus 24 (26 −
						// 2, 32 − 8), so the second record repeats the first record's layout
						// shifted by 24.
						state1.StartData = 2;
						time1.StartData = 8;
						state2.StartData = 26;
						time2.StartData = 32;

						state1.Type = state2.Type = Pin.Types.DEC;
						state1.BinaryFormat = state2.BinaryFormat = true;
						// Each state is a single bit (Bit 1, Len 1) shown as ALARM or RESET, and
						// each time is a 6‑long TIMESTRING field.
						state1.Bit = state2.Bit = 1;
						state1.OneText = state2.OneText = "ALARM";
						state1.ZeroText = state2.ZeroText = "RESET";
						state1.Len = state2.Len = 1;
						time2.EUCode = time1.EUCode = 7 & 0x007;
						time1.Len = time2.Len = 6;
						// All four fields take their Code from the alarm flag variable, so they
						// read from the same source as the alarm node.
						state1.Code = state2.Code = time1.Code = time2.Code = (node.Variables [0] as PanelVariable).Code;
						// Layout from begaddress: state at +0, its time at +1 to +6, second state
						// at +7, its time at +8 to +13. With begaddress 500 the fields start at
						// 500, 501, 507 and 508.
						state1.Address = begaddress;
						state2.Address = begaddress + 7;
						time1.Address = begaddress + 1;
						time2.Address = begaddress + 8;
                        time1.Type = time2.Type = Pin.Types.TIMESTRING;
						
						tracenode.Variables.Add (state1);
						tracenode.Variables.Add (time1);
						tracenode.Variables.Add (state2);
						tracenode.Variables.Add (time2);						
					} 						
					// This step sits outside the null check, so an alarm without a display node
					// still uses its slot and the following alarms stay aligned with
					// GenerateHMIGetAlarmsTrace.
					begaddress += RS485_MESSAGE_LEN;						
				}
			}
			group.AddNode (metagroup);
		}
		
		/// <summary>
		/// Adds one read-only display node per ADC with block code 8388608 + position. The board
		/// entry supplies only the name and remark. Address, length, EU, range, formula, type and
		/// digits come from the variable with that name.
		/// </summary>
		public void GenerateADCforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (ADC adc in this.Boards.ADCs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8388608 + index);
				index++;
				// The lookup result is used with no check, so each ADC must have a variable of the
				// same name.
				Variable variable = GetVariableByName (adc.Name);
				// The node reads with the PLC's own Code, not a code stored on the variable.
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Len = variable.Len;
				var.EU = variable.EU;
				var.MinValue = variable.MinValue;
				var.MaxValue = variable.MaxValue;
				var.AccessRights = HMI.AccessRights.READABLE;
				var.Formula = variable.Formula;
				var.Type = variable.Type;
				var.Digits = variable.Digits;
				// Dots become underscores in the node name, so a name like a.b becomes a_b.
				node.Name = adc.Name.Replace (".", "_");
				group.AddNode (node);
				
				// Remark and display string are set after the node is in the group. Export is on
				// only for a non-empty remark, so an I/O point without a remark is not exported.
				node.Remark = adc.Remark;
				node.SetDisplayString (node.Remark, false);	
				node.Export = node.Remark != "";
			}
		}
		
		/// <summary>
		/// Adds one read-only display node per DI with block code 8390656 + position, the base
		/// GenerateHMIGetDIs also uses. Each node is a single bit (Len 1, Bit and texts taken from
		/// the variable of the same name).
		/// </summary>
		public void GenerateDIforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (DI di in this.Boards.DIs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8390656 + index);
				index++;
				Variable variable = GetVariableByName (di.Name);
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Bit = variable.Bit;
				var.Len = 1;
				var.OneText = variable.OneText;
				var.ZeroText = variable.ZeroText;
				var.AccessRights = HMI.AccessRights.READABLE;
				var.Type = variable.Type;
				node.Name = di.Name.Replace (".", "_");
				group.AddNode (node);
				
				node.Remark = di.Remark;
				node.SetDisplayString (node.Remark, false);				
				node.Export = node.Remark != "";
			}
		}

		/// <summary>
		/// Adds one read-only display node per DO with block code 8392704 + position, shared with
		/// GenerateHMIGetDOs. Each node reads one bit and shows the variable's OneText or ZeroText.
		/// </summary>
		public void GenerateDOforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (DO doo in this.Boards.DOs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8392704 + index);
				index++;
				Variable variable = GetVariableByName (doo.Name);
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Bit = variable.Bit;
				var.Len = 1;
				var.OneText = variable.OneText;
				var.ZeroText = variable.ZeroText;
				var.AccessRights = HMI.AccessRights.READABLE;
				var.Type = variable.Type;
				node.Name = doo.Name.Replace (".", "_");
				group.AddNode (node);
				
				node.Remark = doo.Remark;
				node.SetDisplayString (node.Remark, false);
				node.Export = node.Remark != "";
			}
		}
		
		
		
		/// <summary>
		/// Adds one read-only display node per DAC with block code 8389632 + position, shared with
		/// GenerateHMIGetDAC. The writable DAC nodes come from GenerateDACManualforDisplay.
		/// </summary>
		public void GenerateDACforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (DAC dac in this.Boards.DACs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8389632 + index);
				index++;
				Variable variable = GetVariableByName (dac.Name);
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Len = variable.Len;
				var.EU = variable.EU;
				var.MinValue = variable.MinValue;
				var.MaxValue = variable.MaxValue;
				var.AccessRights = HMI.AccessRights.READABLE;
				var.Formula = variable.Formula;
				var.Type = variable.Type;
				var.Digits = variable.Digits;
				node.Name = dac.Name.Replace (".", "_");
				group.AddNode (node);
				
				node.Remark = dac.Remark;
				node.SetDisplayString (node.Remark, false);	
				node.Export = node.Remark != "";
			}
		}
		
		/// <summary>
		/// Adds one read-only HMI analog node per DAC, copying scaling from the variable of the
		/// same name. Export depends on exporttype, and the OPC_DATABASETELE export also gets a
		/// float Xaml template.
		/// </summary>
		public void GenerateHMIGetDAC (ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			
			int index = 0;
			foreach (DAC dac in this.Boards.DACs)
			{
				HMIAnalogNode hminode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8389632 + index);
				index++;
				Variable variable = GetVariableByName (dac.Name);
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = variable.Len;
				hminode.EU = variable.EU;
				hminode.MinValue = variable.MinValue;
				hminode.MaxValue = variable.MaxValue;
				hminode.AccessRights = HMI.AccessRights.READABLE;
				// Deadband is assigned twice. The value that stays is the later 0.1.
				hminode.Deadband = 0;
				hminode.SamplingTime = 1000;
				hminode.Formula = variable.Formula;
				hminode.InvFormula = variable.InvFormula;
				hminode.Digits = variable.Digits;
				hminode.Type = variable.Type;
				hminode.Deadband = 0.1;
				// The canonical type is IEEE whatever the variable's own Type is, while Type keeps
				// the variable's type.
				hminode.CanonicalType = Pin.Types.IEEE;
				hminode.Name = dac.Name.Replace (".", "_");
				hmigroup.AddNode (hminode);
				
				hminode.Remark = dac.Remark;
				hminode.SetDisplayString (hminode.Remark, page);
				
				// For DISPLAY exports only points with a remark are exported. Any other export
				// type exports every DAC.
				if (exporttype == HMI.ExportTypes.DISPLAY)
				{
					hminode.Export = hminode.Remark != "";
				} 
				else hminode.Export = true;

				if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
				{
					// Passing "{0}" as the first format argument puts a literal {0} back where the
					// template had it, so the result still has one slot for a later string.Format.
					// Digits 0 gives the number format "0", and Digits 2 gives "0.00".
					hminode.Xaml = string.Format (XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE_FLOAT, hminode.Remark), 
						"{0}",
						hminode.EU,
						hminode.Digits == 0 ? "0" : "0." + new string ('0', hminode.Digits),
						hminode.MinFormulaValue,
						hminode.MaxFormulaValue);
				}
			}
		}
		
		
		/// <summary>
		/// Adds three 16-bit HMI words that cover DI 1–16, 17–32 and 33–48, with block codes
		/// 8390720 + 0, 1, 2. Each word takes the address of its first DI. The count is fixed at 3
		/// whatever Boards.DIs holds.
		/// </summary>
		public virtual void GenerateHMIGetDIWords (ref HMINodeGroup hmigroup, HMI.ExportTypes exporttype, bool showremark, bool page)
		{
			HMIAnalogNode hminode;
			int count = 3;
			for (int i = 0; i < count; i++)
			{
				hminode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8390720 + i);
				// For i = 1 this looks up "DI.17", and the word is read from that variable's
				// address with Len 2.
				Variable variable = GetVariableByName ("DI." + (i * 16 + 1).ToString ());
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = 2;
				hminode.EU = variable.EU;
				hminode.MinValue = 0;
				// The range spans the full UINT16 range from Pin.MaxValues, and Digits is 0, so
				// the word shows as a plain unsigned integer.
				hminode.MaxValue = Pin.MaxValues [(int)Pin.Types.UINT16];
				hminode.AccessRights = HMI.AccessRights.READABLE;
				hminode.Deadband = 0;
				hminode.SamplingTime = 1000;
				hminode.Digits = 0;
				hminode.Type = Pin.Types.UINT16;
				hminode.CanonicalType = Pin.Types.UINT16;
				// For i = 1 the name is DIAREA_STRING followed by "17_32".
				hminode.Name = DIAREA_STRING + (i * 16 + 1).ToString () + "_" + ((i + 1) * 16).ToString ();
				hmigroup.AddNode (hminode);
				hminode.Remark = "";
                // These words have no remark, so the display string is built from the name and the
                // group's view type alone.
                hminode.DisplayString = HMI.CreateDisplayString (hminode.Name, hminode.Remark, hmigroup.DisplayViewType);    
				
				// The OPC template gets an empty EU, format "0" (Digits is 0) and the range 0 to
				// the UINT16 maximum, with {0} kept for later filling.
				if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
				{
					hminode.Xaml = string.Format (XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE, hminode.Remark), 
						"{0}",
						"",
						hminode.Digits == 0 ? "0" : "0." + new string ('0', hminode.Digits),
						hminode.MinValue,
						hminode.MaxValue);
				}

                        // padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
                        // il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
                        string label = hminode.GetStandardDisplayString();

                        // A 12-character label gives StartData1 28 on a page and 8 otherwise. A
                        // label longer than the width gives a negative value.
                        if (page)
                            hminode.StartData1 = 40 - label.Length;
                        else 
                            hminode.StartData1 = 20 - label.Length;
			}
		}

		/// <summary>
		/// Adds one read-only HMI digital node per DI with block code 8390656 + position, the DI
		/// display base. The Export rule and the OPC Xaml follow exporttype.
		/// </summary>
		public virtual void GenerateHMIGetDIs (ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
		    HMIDigitalNode hminode;
			int index = 0;
			foreach (DI di in this.Boards.DIs)
			{
				hminode = new HMIDigitalNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8390656 + index);
				index++;
				Variable variable = GetVariableByName (di.Name);
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Bit = variable.Bit;
				hminode.OneText = variable.OneText;
				hminode.ZeroText = variable.ZeroText;
				hminode.AccessRights = HMI.AccessRights.READABLE;
				hminode.SamplingTime = 1000;
				hminode.Type = variable.Type;
				// Type comes from the variable, while CanonicalType is fixed to DI.
				hminode.CanonicalType = Pin.Types.DI;
				hminode.Name = di.Name.Replace (".", "_");
				hmigroup.AddNode (hminode);
				hminode.Remark = di.Remark;
				hminode.SetDisplayString (hminode.Remark, page);
				
				if (exporttype == HMI.ExportTypes.DISPLAY)
				{
					hminode.Export = hminode.Remark != "";
				}
				else
				{
					hminode.Export = true;
				}
					

				if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
				{
					// The bool template is used as returned, so no format arguments are filled
					// here.
					hminode.Xaml = XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE_BOOL, hminode.Remark);
				}
			}
		}
		
		
		/// <summary>
		/// Works like GenerateHMIGetDIWords for DO 1–48, with block codes 8392768 + 0, 1, 2 and
		/// "DO.1", "DO.17", "DO.33" as address sources. It sets neither Export nor Xaml.
		/// </summary>
		public virtual void GenerateHMIGetDOWords (ref HMINodeGroup hmigroup, bool showremark, bool page)
		{
			HMIAnalogNode hminode;
			int count = 3;
			for (int i = 0; i < count; i++)
			{
				hminode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8392768 + i);
				Variable variable = GetVariableByName ("DO." + (i * 16 + 1).ToString ());
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = 2;
				hminode.EU = variable.EU;
				hminode.MinValue = 0;
				hminode.MaxValue = Pin.MaxValues [(int)Pin.Types.UINT16];
				hminode.AccessRights = HMI.AccessRights.READABLE;
				hminode.Deadband = 0;
				hminode.SamplingTime = 1000;
				hminode.Digits = 0;
				hminode.Type = Pin.Types.UINT16;
				hminode.CanonicalType = Pin.Types.UINT16;
				hminode.Name = DOAREA_STRING + (i * 16 + 1).ToString () + "_" + ((i + 1) * 16).ToString ();
				hmigroup.AddNode (hminode);
				hminode.Remark = "";
                hminode.DisplayString = HMI.CreateDisplayString (hminode.Name, hminode.Remark, hmigroup.DisplayViewType);    

                        // padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
                        // il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
                        string label = hminode.GetStandardDisplayString();

                        if (page)
                            hminode.StartData1 = 40 - label.Length;
                        else 
                            hminode.StartData1 = 20 - label.Length;
			}
		}
		
		/// <summary>
		/// Adds one read-only HMI digital node per DO with block code 8392704 + position. The
		/// Export rule and the OPC bool Xaml follow exporttype, as for DIs.
		/// </summary>
		public void GenerateHMIGetDOs (ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int index = 0;
		    HMIDigitalNode hminode;
			foreach (DO doo in this.Boards.DOs)
			{
				hminode = new HMIDigitalNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8392704 + index);
				index++;
				Variable variable = GetVariableByName (doo.Name);
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = 1;
				hminode.Bit = variable.Bit;
				hminode.OneText = variable.OneText;
				hminode.ZeroText = variable.ZeroText;
				hminode.AccessRights = HMI.AccessRights.READABLE;
				hminode.SamplingTime = 1000;
				hminode.Type = variable.Type;
				hminode.CanonicalType = Pin.Types.DI;
				hminode.Name = doo.Name.Replace (".", "_");
				hmigroup.AddNode (hminode);
				hminode.Remark = doo.Remark;
				hminode.SetDisplayString (hminode.Remark, page);
				
				if (exporttype == HMI.ExportTypes.DISPLAY)
				{
					hminode.Export = hminode.Remark != "";
				}
				else
				{
					hminode.Export = true;
				}
				
				if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
				{
					hminode.Xaml = XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE_BOOL, hminode.Remark);
				}
			}
		}
		
		/// <summary>
		/// For each DAC adds two writable HMI nodes: a setpoint read from "AOM." plus the subname,
		/// and an A/M switch read from "SWAO." plus the subname. Their block codes match those of
		/// GenerateDACManualforDisplay.
		/// </summary>
		public void GenerateHMIGetDACManual (ref HMINodeGroup hmigroup, bool showremark, bool page)
		{
			int index = 0;
			foreach (DAC dac in this.Boards.DACs)
			{				
				HMIAnalogNode hminode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8389760 + index);
				index++;
				// The first three characters of the DAC name are dropped, so a name "ab.7" gives
				// subname "7" and lookups "AOM.7" and "SWAO.7". A name shorter than 3 characters
				// makes Substring throw ArgumentOutOfRangeException.
				string subname = dac.Name.Substring (3, dac.Name.Length - 3);
				Variable variable = GetVariableByName ("AOM." + subname);
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = variable.Len;
				hminode.EU = variable.EU;
				hminode.MinValue = variable.MinValue;
				hminode.MaxValue = variable.MaxValue;
				hminode.AccessRights = HMI.AccessRights.READWRITE;
				hminode.Deadband = 0;
				hminode.SamplingTime = 1000;
				hminode.Formula = variable.Formula;
				hminode.InvFormula = variable.InvFormula;
				hminode.Digits = variable.Digits;
				hminode.Type = variable.Type;
				hminode.CanonicalType = Pin.Types.IEEE;
				hminode.Name = "Set_" + dac.Name.Replace (".", "_");
				hmigroup.AddNode (hminode);
				hminode.Remark = dac.Remark;
					
				// The label is fixed as "Set. " plus the DAC name instead of going through
				// SetDisplayString, so the remark is not part of the label.
				hminode.DisplayString = "Set. " + dac.Name;
                        // padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
                        // il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
                        string label = hminode.GetStandardDisplayString ();
                        
                        if (page)
							hminode.StartData1 = 40 - label.Length;
						else 
							hminode.StartData1 = 20 - label.Length;

					HMIDigitalNode hminode2 = new HMIDigitalNode ();
					HMINode.HMIID_SetPLCCode (ref hminode2.HMIID, UniqueID);
					// index was already incremented, so the first DAC's switch gets 8390016 + 1
					// while its setpoint got 8389760 + 0.
					HMINode.HMIID_SetBlockCode (ref hminode2.HMIID, 8390016 + index);
					// variable is reused for the switch lookup. The setpoint node already copied
					// everything it needs from the earlier result.
					variable = GetVariableByName ("SWAO." + subname);
					hminode2.Code = Code;
					hminode2.Address = variable.AbsoluteAddress;
					hminode2.Len = 1;
					hminode2.Bit = variable.Bit;
					hminode2.OneText = variable.OneText;
					hminode2.ZeroText = variable.ZeroText;
					hminode2.AccessRights = HMI.AccessRights.READWRITE;
					hminode2.SamplingTime = 1000;
					hminode2.Type = variable.Type;
					hminode2.CanonicalType = Pin.Types.DI;
					hminode2.Name = "AM_" + dac.Name.Replace (".", "_");
					hmigroup.AddNode (hminode2);
					hminode2.Remark = dac.Remark;
					hminode2.DisplayString = "A/M " + dac.Name;
							// padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
							// il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
							label = hminode2.GetStandardDisplayString ();
							
							if (page)
								hminode2.StartData1 = 40 - label.Length;
							else 
								hminode2.StartData1 = 20 - label.Length;
			}
		}
		
		/// <summary>
		/// For each DO adds a writable HMI command node read from "DOM." plus the subname and a
		/// writable A/M switch read from "SWDO." plus the subname. Both nodes get a BOOLMARK Xaml
		/// whatever the export type, and Export is not set here.
		/// </summary>
		public void GenerateHMIGetDOManual (ref HMINodeGroup hmigroup, bool showremark, bool page)
		{
			int index = 0;
			foreach (DO doo in this.Boards.DOs)
			{				
				HMIDigitalNode hminode = new HMIDigitalNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8392832 + index);
				index++;
				// The subname is taken as in GenerateHMIGetDACManual: the DO name without its
				// first three characters.
				string subname = doo.Name.Substring (3, doo.Name.Length - 3);
				Variable variable = GetVariableByName ("DOM." + subname);
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = 1;
				hminode.Bit = variable.Bit;
				hminode.OneText = variable.OneText;
				hminode.ZeroText = variable.ZeroText;
				hminode.AccessRights = HMI.AccessRights.READWRITE;
				hminode.SamplingTime = 1000;
				hminode.Type = variable.Type;
				hminode.CanonicalType = Pin.Types.DI;
				hminode.Name = doo.Name.Replace (".", "_");
				hmigroup.AddNode (hminode);
				hminode.Remark = doo.Remark;
				hminode.DisplayString = HMI.CreateDisplayString (hminode.Name, hminode.Remark, hmigroup.DisplayViewType);    
                // The label that stays is "Set. " plus the DO name, which replaces the string
                // built on the line above.
                hminode.DisplayString = "Set. " + doo.Name;
						// padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
						// il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
						string label = hminode.GetStandardDisplayString ();
						
						if (page)
							hminode.StartData1 = 40 - label.Length;
						else 
							hminode.StartData1 = 20 - label.Length;

				// The template keeps {0} for later and gets the node's one and zero texts as its
				// next two arguments.
				hminode.Xaml = string.Format (XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE_BOOLMARK, hminode.Remark), 
					"{0}",
					hminode.OneText,
					hminode.ZeroText);

					HMIDigitalNode hminode2 = new HMIDigitalNode ();
					HMINode.HMIID_SetPLCCode (ref hminode2.HMIID, UniqueID);
					// As with the DAC switch, index is already incremented here, so the first DO's
					// switch gets 8393088 + 1 and its command node gets 8392832 + 0.
					HMINode.HMIID_SetBlockCode (ref hminode2.HMIID, 8393088 + index);
					variable = GetVariableByName ("SWDO." + subname);
					hminode2.Code = Code;
					hminode2.Address = variable.AbsoluteAddress;
					hminode2.Len = 1;
					hminode2.Bit = variable.Bit;
					hminode2.OneText = variable.OneText;
					hminode2.ZeroText = variable.ZeroText;
					hminode2.AccessRights = HMI.AccessRights.READWRITE;
					hminode2.SamplingTime = 1000;
					hminode2.Type = variable.Type;
					hminode2.CanonicalType = Pin.Types.DI;
					hminode2.Name = "AM_" + doo.Name.Replace (".", "_");
					hmigroup.AddNode (hminode2);
					hminode2.Remark = doo.Remark;
					hminode2.DisplayString = "A/M " + doo.Name;
							// padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
							// il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
							label = hminode2.GetStandardDisplayString ();
							
							if (page)
								hminode2.StartData1 = 40 - label.Length;
							else 
								hminode2.StartData1 = 20 - label.Length;

					hminode2.Xaml = string.Format (XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_DATATELE_BOOLMARK, hminode2.Remark), 
						"{0}",
						hminode2.OneText,
						hminode2.ZeroText);
			}
		}
		
		/// <summary>
		/// Adds writable display nodes for each DAC: the setpoint from "AOM." and the A/M switch
		/// from "SWAO." (same subname rule), both at AccessLevel 1.
		/// </summary>
		public void GenerateDACManualforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (DAC dac in this.Boards.DACs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8389760 + index);
				// In this method index is raised once per DAC. Setpoints get 8389760 + 0, 1, 2
				// and so on, and switches get 8390016 + 1, 2, 3 and so on.
				index++;
				// The subname drops the first three characters of the DAC name, exactly as in the
				// HMI manual method, so both outputs address the same AOM and SWAO variables.
				string subname = dac.Name.Substring (3, dac.Name.Length - 3);
				Variable variable = GetVariableByName ("AOM." + subname);
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Len = variable.Len;
				var.EU = variable.EU;
				var.MinValue = variable.MinValue;
				var.MaxValue = variable.MaxValue;
				// Display nodes use WRITEABLE where the matching HMI nodes use READWRITE.
				var.AccessRights = HMI.AccessRights.WRITEABLE;
				var.Formula = variable.Formula;
				var.Type = variable.Type;
				var.Digits = variable.Digits;
				node.Name = "Set_" + dac.Name.Replace (".", "_");
				group.AddNode (node);

				node.Remark = dac.Remark;
				// String is set directly to "Set. " plus the name, so the remark does not appear
				// in the shown text.
				node.String = "Set. " + dac.Name;
				
				node.Export = node.Remark != "";
				node.AccessLevel = 1;

				{
					VariablesNode node2 = new VariablesNode ();
					var = new PanelVariable ();
					node2.Variables.Add (var);
					BaseNode.Panel_SetPLCCode (ref node2.ID, UniqueID);
					BaseNode.Panel_SetBlockCode (ref node2.ID, 8390016 + index);
					variable = GetVariableByName ("SWAO." + subname);
					var.Code = Code;
					var.Address = variable.AbsoluteAddress;
					var.Len = 1;
					var.Bit = variable.Bit;
					var.OneText = variable.OneText;
					var.ZeroText = variable.ZeroText;
					var.AccessRights = HMI.AccessRights.WRITEABLE;
					var.Type = variable.Type;
					node2.Name = "AM_" + dac.Name.Replace (".", "_");
					group.AddNode (node2);

					node2.Remark = dac.Remark;
					node2.String = "A/M " + dac.Name;
					node2.AccessLevel = 1;
					node2.Export = node2.Remark != "";

					// Only the switch is offset: StartData is 24 minus the length of its standard
					// EU string, so a 5-character string gives 19.
					string toswap = var.GetStandardEUDisplayString (var.Type);
					var.StartData = 24 - toswap.Length;
				}

				node.Export = node.Remark != "";
			}
		}
		
		/// <summary>
		/// Adds writable display nodes for each DO: the command bit from "DOM." and the A/M switch
		/// from "SWDO.", both at AccessLevel 1. Unlike the DAC method, both get a StartData offset.
		/// </summary>
		public void GenerateDOManualforDisplay (ref GroupNode group)
		{
			int index = 0;
			foreach (DO doo in this.Boards.DOs)
			{		
				VariablesNode node = new VariablesNode ();
				PanelVariable var = new PanelVariable ();
				node.Variables.Add (var);
				BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, 8392832 + index);
				index++;
				string subname = doo.Name.Substring (3, doo.Name.Length - 3);
				Variable variable = GetVariableByName ("DOM." + subname);
				var.Code = Code;
				var.Address = variable.AbsoluteAddress;
				var.Bit = variable.Bit;
				var.Len = 1;
				var.OneText = variable.OneText;
				var.ZeroText = variable.ZeroText;
				var.AccessRights = HMI.AccessRights.WRITEABLE;
				var.Type = variable.Type;
				node.Name = doo.Name.Replace (".", "_");
				group.AddNode (node);
				node.Remark = doo.Remark;
				node.String = "Set. " + doo.Name;
				node.AccessLevel = 1;
				node.Export = node.Remark != "";
					
				// The offset is 24 minus the length of the standard EU string for the variable's
				// type; a 3-character string gives 21.
				string toswap = var.GetStandardEUDisplayString (var.Type);
				var.StartData = 24 - toswap.Length;

				{
					// node and var are reassigned only after the first node has been added to
					// group, so the command node keeps its own settings.
					node = new VariablesNode ();
					var = new PanelVariable ();
					node.Variables.Add (var);
					BaseNode.Panel_SetPLCCode (ref node.ID, UniqueID);
					BaseNode.Panel_SetBlockCode (ref node.ID, 8393088 + index);
					variable = GetVariableByName ("SWDO." + subname);
					var.Code = Code;
					var.Address = variable.AbsoluteAddress;
					var.Bit = variable.Bit;
					var.Len = 1;
					var.OneText = variable.OneText;
					var.ZeroText = variable.ZeroText;
					var.AccessRights = HMI.AccessRights.WRITEABLE;
					var.Type = variable.Type;
					node.Name = "AM_" + doo.Name.Replace (".", "_");
					group.AddNode (node);
					node.Remark = doo.Remark;
					node.String = "A/M " + doo.Name;
					node.AccessLevel = 1;
					node.Export = node.Remark != "";
						
					toswap = var.GetStandardEUDisplayString (var.Type);
					var.StartData = 24 - toswap.Length;
				}
			}
		}
		

		/// <summary>
		/// Adds an HMI group per program holding HMI nodes for its variables. Variables with bit 64
		/// set in their Type, alarm variables, and ROM variables on a PLC that is not a
		/// StandAlonePLC are skipped. Alarms come from GenerateHMIGetAlarms instead.
		/// </summary>
		public void GenerateHMIVariables (ref HMINodeGroup hmigroup, ref ArrayList programs, HMI.ExportTypes exporttype, bool page)
		{
			HMINodeGroup group = null;
			foreach (Program prog in programs)
			{
				group = null;
				foreach (Variable variable in prog.Variables)
				{
					// The empty branches are the skip cases, and only a variable that passes all
					// three tests reaches the else block.
					if (((int)variable.Type & 64) != 0) {}
					else
						if (variable is AlarmVariable) {}
						else
							if (variable.MemoryType == Variable.MemoryTypes.ROM && !(this is StandAlonePLC)) {}
							else
							{
								// Sampling time is the program's scheduling period times 10, so a
								// 50 ms program samples every 500.
								HMINode hmination = variable.GenerateHMINode (this, prog.SchedulingMilliseconds () * 10, exporttype, page);
								if (hmination != null && exporttype == HMI.ExportTypes.DISPLAY)
								{
									hmination.Export = hmination.Remark != "";
								}
								else if (hmination != null)
								    hmination.Export = true;
								if (hmination != null)
								{
									// Export ends up true for every generated node, since this
									// assignment runs after the remark-based one.
									hmination.Export = true;
									// The group is created only when the program yields its first
									// node, so a program with no generated nodes leaves no empty
									// group. group is reset for each program.
									if (group == null)
									{
										group = new HMINodeGroup (prog.Name);
										hmigroup.AddNode (group);
                                        group.SetDisplayString(prog.Name, page);
									}
									group.AddNode (hmination);
								}
							}
				}
			}
		}
		
		/// <summary>
		/// Display-tree counterpart of GenerateHMIVariables. It applies the same three skip tests,
		/// creates one group per program only when that program yields a node, and sets every
		/// node's Export to true.
		/// </summary>
		public void GenerateVariablesforDisplay (ref GroupNode group, ref ArrayList programs)
		{
			GroupNode grouptmp = null;
			foreach (Program prog in programs)
			{
				grouptmp = null;
				foreach (Variable variable in prog.Variables)
				{
					if (((int)variable.Type & 64) != 0) {}
					else
						if (variable is AlarmVariable) {}
						else
							if (variable.MemoryType == Variable.MemoryTypes.ROM && !(this is StandAlonePLC)) {}
							else
							{
								// GenerateDisplayNode can return null, and such variables add
								// nothing.
								VariablesNode node = variable.GenerateDisplayNode (this);
								if (node != null) node.Export = node.Remark != "";
								
								if (node != null)
								{
									node.Export = true;
									if (grouptmp == null)
									{
										grouptmp = new GroupNode (prog.Name);

										group.AddNode (grouptmp);
                                        grouptmp.SetDisplayString(prog.Name, false);
									}
									grouptmp.AddNode (node);
								}
							}
				}
				
			}
		}

		/// <summary>
		/// Adds one HMI node per AlarmVariable, marked as ALARM category, then one extra COM node.
		/// Alarm block codes are 8393744 + 1, 2 and so on, matching GenerateAlarmsforDisplay.
		/// </summary>
		public void GenerateHMIGetAlarms (ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int index = 0;
			Variable variablecom = null;
			foreach (Variable variable in Variables)
			{
				if (variable is AlarmVariable)
				{
					// Incremented before use and also for alarms that yield no node, so codes stay
					// tied to alarm position.
					index++;

					HMINode hmination = variable.GenerateHMINode (this, 1000, exporttype, page);
					variablecom = variable;
					if (hmination != null)
					{
						HMINode.HMIID_SetBlockCode (ref hmination.HMIID, 8393744 + index);
						hmination.Category = HMI.Categories.ALARM;

						// For DISPLAY exports only alarms with a remark are exported and the node
						// is marked ModifyByReset, which needs it to be an HMIBaseNode. Other
						// export types export every alarm.
						if (exporttype == HMI.ExportTypes.DISPLAY)
						{
							hmination.Export = hmination.Remark != "";
							((HMIBaseNode)hmination).ModifyByReset = true;
						} else hmination.Export = true;

						hmigroup.AddNode (hmination);
						// An alarm gets the reset Xaml only in OPC_DATABASETELE exports and only
						// when its variable has a remark. In every other case Xaml is set to
						// empty.
						if (exporttype == HMI.ExportTypes.OPC_DATABASETELE && variable.Remark != "")
						{
							hmination.Xaml = XamlCreator.GetParametrizedXaml (XamlCreator.ObjType.OPC_ALARM_RESET, hmination.Remark);
						}
						else
							hmination.Xaml = "";
					}
				}				
			}
			// variablecom holds the last AlarmVariable seen, and a second node built from it is
			// renamed COM with a fixed remark and no Xaml, then appended after all alarms. With no
			// alarms no COM node is added. Its block code is not set here.
			if (variablecom != null)
			{
				HMINode hmination = variablecom.GenerateHMINode (this, 1000, exporttype, page);
				if (hmination != null)
				{
					hmination.Name = "COM";
					hmination.Remark = "Problemi di Comunicazione";
					hmination.Xaml = "";
					hmigroup.AddNode(hmination);
				}
            }
        }

		/// <summary>
		/// Adds one read-only ASCII buffer node per AlarmVariable that reads that alarm's whole
		/// trace record, named after the variable with dots replaced and "_Trace" appended.
		/// </summary>
		public void GenerateHMIGetAlarmsTrace (ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int index = 0;
			foreach (Variable variable in Variables)
			{
				if (variable is AlarmVariable)
				{
					HMIBufferNode hminode = new HMIBufferNode ();
					HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
					// index starts at 0 and is raised after use, so the first alarm gets block
					// code 8393444 + 0 and address ALARMSTRACEAREA_ADDRESS. The third alarm's
					// record starts at ALARMSTRACEAREA_ADDRESS + 2 × RS485_MESSAGE_LEN.
					HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8393444 + index);
					hminode.Export = true;
					hminode.Name = variable.Name.Replace (".", "_") + "_Trace";
					// One buffer covers a full RS485_MESSAGE_LEN record, sampled every 10000
					// instead of the 1000 used for the other nodes in this file.
					hminode.Len = RS485_MESSAGE_LEN;
					hminode.AccessRights = HMI.AccessRights.READABLE;
					hminode.Remark = "";
					hminode.SamplingTime = 10000;
					hminode.Code = Code;
					hminode.Type = Pin.Types.ASCII;
					hminode.CanonicalType = Pin.Types.ASCII;
					hminode.Address = ALARMSTRACEAREA_ADDRESS + RS485_MESSAGE_LEN * index;
					
					hmigroup.AddNode (hminode);
					index++;
				}
			}
		}
		
		/// <summary>
		/// Adds 16-bit HMI words that pack the event bits, 16 alarms per word, with block codes
		/// 8393344 + i.
		/// </summary>
		public void GenerateHMIGetAlarmsWord (ref HMINodeGroup hmigroup,
		                                      bool showremark,
		                                      HMI.ExportTypes exporttype, bool page)
		{
			// Integer division drops any remainder: MaxAlarms 40 gives 2 words covering events
			// 1–32.
			int count = MaxAlarms / 16;
			
			HMIAnalogNode hminode;
			for (int i = 0; i < count; i++)
			{
				hminode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref hminode.HMIID, UniqueID);
				HMINode.HMIID_SetBlockCode (ref hminode.HMIID, 8393344 + i);
				// Word i is read from the variable "EV." plus (i × 2) plus ".0", so i = 0 uses
				// "EV.0.0" and i = 1 uses "EV.2.0", matching the 2-long words.
				Variable variable = GetVariableByName ("EV." + (i * 2).ToString () + ".0");
				hminode.ShowRemark = showremark;
				hminode.Code = Code;
				hminode.Address = variable.AbsoluteAddress;
				hminode.Len = 2;
				hminode.EU = variable.EU;
				hminode.MinValue = 0;
				hminode.MaxValue = Pin.MaxValues [(int)Pin.Types.UINT16];
				hminode.AccessRights = HMI.AccessRights.READABLE;
				hminode.Deadband = 0;
				hminode.SamplingTime = 1000;
				hminode.Digits = 0;
				hminode.Type = Pin.Types.UINT16;
				hminode.CanonicalType = Pin.Types.UINT16;
				// For i = 1 the name is "Events17_32".
				hminode.Name = "Events" + (i * 16 + 1).ToString () + "_" + ((i + 1) * 16).ToString ();
				hmigroup.AddNode (hminode);
				hminode.Remark = "";
				hminode.DisplayString = HMI.CreateDisplayString (hminode.Name, hminode.Remark, hmigroup.DisplayViewType);    

                        // padding dei campi label delle variabili nelle pagine di un MODULO SKETCH
                        // il campo value col padding del label deve avere lunghezza complessiva di 20 caratteri
                        string label = hminode.GetStandardDisplayString();

                        if (page)
                            hminode.StartData1 = 40 - label.Length;
                        else 
                            hminode.StartData1 = 20 - label.Length;
			}
		}
		
	}
	#endregion
}
