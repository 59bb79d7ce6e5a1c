/*
 * Builds the HMI node descriptions for one PLC: a diagnostic set, several clock nodes and one
 * analog node per ADC. Each node carries the PLC's Code and an ID made from the PLC's UniqueID
 * plus a block code. Block codes separate the node families: 0x800000 upward for ADCs, 0x81xxxx
 * for diagnostics and 0x82xxxx for clocks. Every method creates fresh nodes, sets their address,
 * type, access rights and sampling time, and adds them to the group the caller passes in. Where a
 * page flag is taken, it picks a width of 40 or 20 columns, and each node's start column is set so
 * its text ends at that width.
 */
using System;
using System.Text;
using System.Collections.Generic;
using SelriVo.IO;
using SelriVo.Runtime;
using SelriVo.Designer;
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
	public partial class PLC : ICloneable, IComparable
	{
		/// <summary>
		/// Fills group with the PLC's diagnostic view in a fixed order. First comes the whole
		/// diagnostic word as one analog value, then the Programs, Reset and System Alarm bits,
		/// then a nested Diagnostic Bit group of per-fault bits. group is taken by ref, but only
		/// AddNode is called on it, so the caller's reference is never replaced. page changes only
		/// the StartData1 offsets and the subgroup's display string.
		/// </summary>
		public void GenerateDiagnosticHMINode(ref HMINodeGroup group, bool page)
		{
			// The diagnostic word is shown as a plain unsigned 16-bit number, with no unit, no
			// scaling formulas and no decimals. Its limits come from the Pin tables indexed by
			// that same type, so the range matches the declared Type.
			HMIAnalogNode h = new HMIAnalogNode();

			h.Code = Code;
			h.Address = DIAGNOSTIC_ADDRESS;
			h.Type = Pin.Types.UNSIGNED_16BIT_INT;
			h.CanonicalType = Pin.Types.UNSIGNED_16BIT_INT;
			h.EU = "";
			h.MinValue = Pin.MinValues[(int)Pin.Types.UNSIGNED_16BIT_INT];
			h.MaxValue = Pin.MaxValues[(int)Pin.Types.UNSIGNED_16BIT_INT];
			h.Formula = "";
			h.InvFormula = "";
			h.Digits = 0;
			h.Len = 3;
			h.Deadband = 0;
			h.AccessRights = HMI.AccessRights.READABLE;
			h.SamplingTime = 5000;
			h.Name = "Diagnostic";
			h.Remark = App.Resources.GetString("STRING_HMIHELP_DIAGNOSTIC");
			h.Export = true;
			// The HMIID is built in three steps on the same field. Block code 0x810001 marks this
			// node, and the digital nodes below take codes from 0x810002 up to 0x81001c, so a new
			// diagnostic entry needs a code not already used in that range.
			HMINode.HMIID_SetPLCCode(ref h.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref h.HMIID, 0x810001);
			HMINode.HMIID_SetSubCode(ref h.HMIID, 0);
			group.AddNode(h);
			// The XAML template from XamlCreator is itself used as the format string. Argument 0
			// is the literal "{0}", so a {0} in the template comes out as {0} again and is left
			// open for a later Format. The other arguments fill in an empty unit, the number
			// pattern "0" and the range 0 to the 16-bit maximum. Any other brace in the template
			// must be doubled, or Format throws.
			h.Xaml = String.Format(XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.Value, h.Remark), "{0}", "", "0", 0, Pin.MaxValues[(int)Pin.Types.UNSIGNED_16BIT_INT]);
			h.DisplayString = h.Name;
			// StartData1 is the start column, chosen so the text ends at column 40 on a page or 20
			// otherwise. For a 12-character string it is 28 or 8. Nothing clamps it, so text
			// longer than the width gives a negative start. The same pattern closes every node
			// below.
			string text = h.GetStandardDisplayString();
			if (page)
				h.StartData1 = 40 - text.Length;
			else
				h.StartData1 = 20 - text.Length;

			// Each digital node is one bit: Address picks the byte, Bit picks the bit within it,
			// and Len is 1. OneText and ZeroText are the texts for the set and clear states. The
			// remaining nodes in this method follow the same template.
			HMIDigitalNode hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810002);
			hb.Code = Code;
			hb.Address = PROGRAM_START_ADDRESS;
			hb.Len = 1;
			hb.Bit = PROGRAM_START_BIT;
			hb.OneText = "RUN";
			hb.ZeroText = "STOP";
			// This node is marked executable as well as readable, unlike the analog word above,
			// which is only readable.
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			// Type is BOOLEAN while CanonicalType is SIGNED_8 on every digital node in this
			// method; keep the pair when adding another.
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Programs";
			group.AddNode(hb);
			hb.Remark = App.Resources.GetString("STRING_HMIHELP_RUNPROGRAMS");
			hb.DisplayString = "Programs";
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			// hb is reused as the variable, but it now holds a new object, so every field is set
			// again and nothing carries over from the Programs node.
			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810003);
			hb.Code = Code;
			hb.Address = COMMAND_ADDRESS;
			hb.Len = 1;
			// Reset is bit 1 of the command byte, a fixed number, while the Programs and alarm bit
			// positions come from constants.
			hb.Bit = 1;
			hb.OneText = "RESET";
			hb.ZeroText = "-----";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Reset";
			group.AddNode(hb);
			hb.Remark = App.Resources.GetString("STRING_HMIHELP_RESET");
			hb.DisplayString = "Reset";
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810004);
			hb.Code = Code;
			hb.Address = GENERALALARM_ADDRESS;
			hb.Len = 1;
			hb.Bit = GENERALALARM_BIT;
			hb.OneText = "ALARM";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "System Alarm";
			// ModifyByReset is set on the System Alarm and on every fault bit in the subgroup, but
			// not on Programs or Reset.
			hb.ModifyByReset = true;
			group.AddNode(hb);
			hb.Remark = "System Alarm";
			hb.DisplayString = "System Alarm";
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			// The per-fault bits go into their own group, which is nested under group. It is added
			// to group before it is filled, and its display string uses the same page flag.
			HMINodeGroup hg = new HMINodeGroup("Diagnostic Bit");

			group.AddNode(hg);
			hg.SetDisplayString("Diagnostic Bit", page);
			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			// The fault bits span three bytes: DIAGNOSTIC_ADDRESS + 2 (bits 0-7), + 1 (bits 0-6)
			// and DIAGNOSTIC_ADDRESS itself (bits 0-3). Block codes rise from 0x81000a in the
			// order the entries are built, but for Farm Sett, which takes the next free one, 0x81001c.
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000a);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 0;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "COM1 RX";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			// On every fault bit the Name also serves as Remark and DisplayString, so renaming an
			// entry changes all three, and through the display string its StartData1 as well.
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000b);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 1;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "COM2 RX";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000c);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 2;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "SPI";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000d);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 3;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "PLC Config";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000e);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 4;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Exec Config";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81000f);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 5;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Task List";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810010);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 6;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Task Types";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810011);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 2;
			hb.Len = 1;
			hb.Bit = 7;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Task Cfg";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810012);
			hb.Code = Code;
			// The second byte of fault bits starts here. Bit 7 of DIAGNOSTIC_ADDRESS + 1 gets no
			// node in this method.
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 0;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Sch Task";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810013);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 1;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Sch Timeout";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810014);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 2;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Sch WB";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810015);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 3;
			// Within this byte, only the Stack bit shows OVERFLOW when set; the others show ERROR.
			hb.OneText = "OVERFLOW";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Stack";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810016);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 4;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "AI Timeout";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810017);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 5;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Setpoints";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810018);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS + 1;
			hb.Len = 1;
			hb.Bit = 6;
			hb.OneText = "ERROR";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Bus";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81001c);
			hb.Code = Code;
			// The last byte is DIAGNOSTIC_ADDRESS itself, the same address the analog word at the
			// top is read from. Its bits 4 to 7 get no node here.
			hb.Address = DIAGNOSTIC_ADDRESS;
			hb.Len = 1;
			hb.Bit = 0;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Farm Sett";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x810019);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS;
			hb.Len = 1;
			hb.Bit = 1;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Sensors";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81001a);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS;
			hb.Len = 1;
			hb.Bit = 2;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Const";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;

			hb = new HMIDigitalNode();

			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x81001b);
			hb.Code = Code;
			hb.Address = DIAGNOSTIC_ADDRESS;
			hb.Len = 1;
			hb.Bit = 3;
			hb.OneText = "CORRUPT";
			hb.ZeroText = "";
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.SamplingTime = 1000;
			hb.Type = Pin.Types.BOOLEAN;
			hb.CanonicalType = Pin.Types.SIGNED_8;
			hb.Name = "Slots";
			hb.ModifyByReset = true;
			hg.AddNode(hb);
			hb.Remark = hb.Name;
			hb.DisplayString = hb.Name;
			text = hb.GetStandardDisplayString();
			if (page)
				hb.StartData1 = 40 - text.Length;
			else
				hb.StartData1 = 20 - text.Length;
		}

		/// <summary>
		/// Adds one clock node at CLOCK_SECONDS_ADDRESS, with Len 8, category CLOCK, block code
		/// 0x820000 and sub code 0. The method is virtual, so a PLC type can supply its own clock
		/// node.
		/// </summary>
		public virtual void GenerateClockHMINode(ref HMINodeGroup group)
		{
			HMIClockNode clock = new HMIClockNode();

			clock.Export = true;
			clock.Code = Code;
			clock.Address = CLOCK_SECONDS_ADDRESS;
			clock.Type = Pin.Types.TIME_SINCE_18860101;
			clock.CanonicalType = Pin.Types.TIME_SINCE_18860101;
			clock.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			clock.SamplingTime = 5000;
			clock.Name = "Clock";
			clock.Remark = App.Resources.GetString("STRING_HMICLOCK_REMARK");
			clock.Len = 8;
			HMINode.HMIID_SetPLCCode(ref clock.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref clock.HMIID, 0x820000);
			HMINode.HMIID_SetSubCode(ref clock.HMIID, 0);
			clock.Category = HMI.Categories.CLOCK;
			group.AddNode(clock);
		}

		/// <summary>
		/// Same shape as GenerateClockHMINode, but the address is fixed and chosen by PLC kind, the
		/// block code is 0x820001 and the node gets a XAML light object.
		/// </summary>
		public virtual void GenerateClock2HMINode(ref HMINodeGroup group)
		{
			HMIClockNode clock = new HMIClockNode();

			clock.Export = true;
			clock.Code = Code;
			// A StandAlonePLC reads this clock from 0x208000e0 and any other PLC from 0x108000e0.
			// The check is on the runtime type, so subclasses of StandAlonePLC also take the first
			// address.
			if (this is StandAlonePLC)
				clock.Address = 0x208000e0;
			else
				clock.Address = 0x108000e0;
			clock.Type = Pin.Types.TIME_SINCE_18860101;
			clock.CanonicalType = Pin.Types.TIME_SINCE_18860101;
			clock.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			clock.SamplingTime = 5000;
			clock.Name = "ClockTime";
			clock.Remark = App.Resources.GetString("STRING_HMICLOCK_REMARK");
			clock.Len = 8;
			HMINode.HMIID_SetPLCCode(ref clock.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref clock.HMIID, 0x820001);
			HMINode.HMIID_SetSubCode(ref clock.HMIID, 0);
			clock.Category = HMI.Categories.CLOCK;
			clock.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.Light, Remark);
			group.AddNode(clock);
		}

		/// <summary>
		/// Adds a time node and then a date node for a display, both with AccessLevel 1, a sampling
		/// time of 1000 and the CLOCK category. Each node carries a DisplayString template and
		/// StartData positions within it.
		/// </summary>
		public void GenerateClockHMINodeforDisplay(ref HMINodeGroup group)
		{
			HMITimeNode h = new HMITimeNode();

			h.Export = true;
			h.Code = Code;
			h.Address = 1048800;
			h.Type = Pin.Types.TIME_SINCE_18860101;
			h.CanonicalType = Pin.Types.TIME_SINCE_18860101;
			// StartData1 to StartData3 are fixed at 6, 9 and 12 instead of being computed from
			// this template, as the diagnostic nodes compute theirs. They must be kept in step
			// with the template by hand.
			h.DisplayString = "Ora    :  :";
			h.StartData1 = 6;
			h.StartData2 = 9;
			h.StartData3 = 12;
			h.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			h.AccessLevel = 1;
			h.SamplingTime = 1000;
			h.Name = "Time";
			h.Remark = App.Resources.GetString("STRING_TIMECLOCK_REMARK");
			HMINode.HMIID_SetPLCCode(ref h.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref h.HMIID, 0x820001);
			HMINode.HMIID_SetSubCode(ref h.HMIID, 0);
			h.Category = HMI.Categories.CLOCK;
			group.AddNode(h);
			HMIDateNode hb = new HMIDateNode();

			hb.Export = true;
			hb.Code = Code;
			hb.Address = 1048803;
			hb.Type = Pin.Types.TIME_SINCE_18860101;
			hb.CanonicalType = Pin.Types.TIME_SINCE_18860101;
			// The date template adds a fourth position, 16, after the three it shares with the
			// time node.
			hb.DisplayString = "Data   /  /    ";
			hb.StartData1 = 6;
			hb.StartData2 = 9;
			hb.StartData3 = 12;
			hb.StartData4 = 16;
			hb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			hb.AccessLevel = 1;
			hb.SamplingTime = 1000;
			hb.Name = "Date";
			hb.Remark = App.Resources.GetString("STRING_DATECLOCK_REMARK");
			HMINode.HMIID_SetPLCCode(ref hb.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref hb.HMIID, 0x820002);
			HMINode.HMIID_SetSubCode(ref hb.HMIID, 0);
			hb.Category = HMI.Categories.CLOCK;
			group.AddNode(hb);
		}

		/// <summary>
		/// Panel variant of the clock. It switches the whole group to the PAGELIST view before
		/// adding the node. Code, address 224, type and rights are set on the node's ClockVariable
		/// rather than on the node itself, and its ID uses the Panel helpers with block code
		/// 0x820001 and sub code 0.
		/// </summary>
		public void GenerateClockNodeforDisplay(ref GroupNode group)
		{
			group.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
			ClockNode clk = new ClockNode();

			clk.Export = true;
			clk.ClockVariable.Code = Code;
			clk.ClockVariable.Address = 224;
			clk.ClockVariable.Type = Pin.Types.TIME_SINCE_18860101;
			clk.ClockVariable.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.EXECUTABLE;
			clk.AccessLevel = 1;
			clk.Name = "Time";
			clk.Remark = App.Resources.GetString("STRING_TIMECLOCK_REMARK");
			BaseNode.Panel_SetPLCCode(ref clk.ID, UniqueID);
			BaseNode.Panel_SetBlockCode(ref clk.ID, 0x820001);
			BaseNode.Panel_SetSubCode(ref clk.ID, 0);
			clk.Category = BaseNode.Categories.CLOCK;
			group.AddNode(clk);
		}

		/// <summary>
		/// Adds one analog node per ADC in Boards.ADCs, in list order, copying address, length,
		/// unit, limits, formula, type and digits from the PLC variable with the same name.
		/// showremark sets each node's ShowRemark, and page feeds SetDisplayString. exporttype
		/// decides both Export and whether any XAML is built.
		/// </summary>
		public void GenerateHMIGetADC(ref HMINodeGroup hmigroup, bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int index;

			index = 0;
			foreach (ADC adc in Boards.ADCs)
			{
				HMIAnalogNode node = new HMIAnalogNode();

				HMINode.HMIID_SetPLCCode(ref node.HMIID, UniqueID);
				// Block codes count up from 0x800000 by position in the list, so three ADCs get
				// 0x800000, 0x800001 and 0x800002. index rises for every ADC, whether it is
				// exported or not, so removing one ADC shifts the codes of all ADCs after it.
				HMINode.HMIID_SetBlockCode(ref node.HMIID, 0x800000 + index);
				index++;
				// Each ADC name must resolve to a variable, because that variable's fields are
				// read directly in the lines below.
				Variable variable = GetVariableByName(adc.Name);

				node.ShowRemark = showremark;
				node.Code = Code;
				node.Address = variable.AbsoluteAddress;
				node.Len = variable.Len;
				node.EU = variable.EU;
				node.MinValue = variable.MinValue;
				node.MaxValue = variable.MaxValue;
				node.AccessRights = HMI.AccessRights.READABLE;
				node.Deadband = 0;
				// Sampling is never faster than 500: an AverageTime of 200 gives 500, and one of
				// 1200 gives 1200.
				node.SamplingTime = Math.Max(500, adc.AverageTime(this));
				node.Formula = variable.Formula;
				node.Type = variable.Type;
				// Type comes from the variable, but CanonicalType is always UNSIGNED_32BIT_INT.
				node.CanonicalType = Pin.Types.UNSIGNED_32BIT_INT;
				node.Digits = variable.Digits;
				// Dots in the ADC name become underscores, so AI.1 is named AI_1. Remark keeps the
				// ADC's own text unchanged and is also passed on as the display text.
				node.Name = adc.Name.Replace(".", "_");
				node.Deadband = 0.1;
				hmigroup.AddNode(node);
				node.Remark = adc.Remark;
				node.SetDisplayString(node.Remark, page);
				// For a DISPLAY export, only ADCs with a non-empty remark are exported; every
				// other export type exports all of them.
				if (exporttype == HMI.ExportTypes.DISPLAY)
					node.Export = (node.Remark != "");
				else
					node.Export = true;
				// Only the OPC_DATABASETELE export gets XAML. The number pattern has one 0 per
				// decimal digit after a point: Digits 0 gives "0" and Digits 2 gives "0.00", while
				// a negative Digits makes the string constructor throw. {0} is passed through as
				// for the diagnostic word, and the range uses MinFormulaValue and MaxFormulaValue.
				if (exporttype == HMI.ExportTypes.OPC_DATABASETELE)
					node.Xaml = String.Format(XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.Value, node.Remark), "{0}", node.EU, (node.Digits == 0) ? "0" : "0." + new string('0', node.Digits), node.MinFormulaValue, node.MaxFormulaValue);
			}
		}
	}

}
