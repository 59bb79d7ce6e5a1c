/*
 * Defines a pump block that inherits the Inserter1BlockSA constructor but builds its own smaller
 * pin set and its own display tree. The factory adds 11 pins. GenerateNodeforDisplay then looks up
 * eight of them by name (Y1, Y2, ALL1, ALL2, C1, C2, T1, T2), so the names must stay in step
 * between the two methods. The display tree is a group node with four child variable nodes. Each
 * child holds two panel variables, one per pin of a pair.
 */
using System;

using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class Pumps1BlockSA : Inserter1BlockSA
	{
		/// <summary>
		/// Calling base() runs the Inserter1BlockSA constructor, so this block also gets the
		/// 74-byte configuration buffer, ISC 18 and TimeToRun 300.
		/// </summary>
		public Pumps1BlockSA() : base()
        {
		}
	
		/// <summary>
		/// The "new" modifier hides the inherited factory. A call through Inserter1BlockSA still
		/// builds an inserter, and only Pumps1BlockSA.CreateForLibrary builds this pin set.
		/// </summary>
		public new static Pumps1BlockSA CreateForLibrary()
		{			
			Pumps1BlockSA m = new Pumps1BlockSA();

			m.Pins = new System.Collections.ArrayList();
			m.Pins.Clear();

			// pump number
			m.Pins.Add(new Pin("T1", Pin.Types.IU, false, 0, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("T2", Pin.Types.IU, false, 1, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("E", Pin.Types.IU, false, 3, 0, Pin.PinType.ANALOG_OUTPUT));

			// timers
			m.Pins.Add(new Pin("C1", Pin.Types.ID, true, 3, 2, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("C2", Pin.Types.ID, true,  3, 3, Pin.PinType.ANALOG_OUTPUT));

			// status
			m.Pins.Add(new Pin("Y1", Pin.Types.IU, true,  0, 6, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("Y2", Pin.Types.IU, true,  1, 6, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("ALL1", Pin.Types.IU, true, 2, 6, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("ALL2", Pin.Types.IU, true, 3, 6, Pin.PinType.ANALOG_OUTPUT));

			m.Pins.Add(new Pin("Ty", Pin.Types.ID, false, 0, 2, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("Tal", Pin.Types.ID, false, 0, 3, Pin.PinType.ANALOG_OUTPUT));

			m.BlockShape = BlockShapes.Pumps1Shape;
			m.Name = "Pumps?";
			m.ImageResource = "IMG_PUMPS1";
			
			// block configuration
			m.Identifier = 122;
			m.Inputs  = 1;
			m.Outputs = 2;
            m.AlarmFeedback = true;
			m.CountEvents = false;
            m.OnlySetAlarms = true;

			return m;
		}
	
		public override GroupNode GenerateNodeforDisplay(PLC plc)
		{
			GroupNode groupNode = new GroupNode();

			// A non-empty Remark becomes the group caption. Otherwise the block Name is used.
			if (Remark != "")
			{
				groupNode.SetDisplayString(Remark, false);
			}
			else
			{
				groupNode.String = Name; 
			}

			// Every node ID is built from three parts: the PLC's UniqueID, this block's UniqueID
			// and a sub code. Sub code 0 marks the group itself, and 1 to 4 mark the child nodes.
			BaseNode.Panel_SetPLCCode(ref groupNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref groupNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref groupNode.ID, 0);

			groupNode.Category =  BaseNode.Categories.PUMPS;

			// ------- status
			VariablesNode vN = new VariablesNode();
			PanelVariable vO = new PanelVariable();
			PanelVariable vZ = new PanelVariable();
			// vO is always bound to the pin ending in 1, and vZ to the pin ending in 2.
			vN.Variables.Add(vO);
			vN.Variables.Add(vZ);

			BaseNode.Panel_SetPLCCode(ref vN.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref vN.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref vN.ID, 1);

			vN.Name = "Y";
			vN.String = "Stato";
			vN.Export = true;


			// Each chained assignment gives both variables the same value.
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ;
			vZ.Code = vO.Code = plc.Code;
            vZ.OneText = vO.OneText = "ON";
            vZ.ZeroText = vO.ZeroText = "OFF";
            vZ.RightAlign = vO.RightAlign = true;

			Pin or = GetPin("Y1");
			Pin zero = GetPin("Y2");
			FillDigitalNode(ref vO, ref or);
			FillDigitalNode(ref vZ, ref zero);

			// StartData is assigned after the fill calls, so any StartData those calls write is
			// replaced. Both digital pairs use 14 and 21.
			vO.StartData = 14;
			vZ.StartData = 21;
			groupNode.AddNode(vN);		// group "output status"


		// ------- alarms
			vN = new VariablesNode();
			vO = new PanelVariable();
			vZ = new PanelVariable();
			vN.Variables.Add(vO);
			vN.Variables.Add(vZ);

			BaseNode.Panel_SetPLCCode(ref vN.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref vN.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref vN.ID, 2);

			vN.Name = "A";
			vN.String = "Allarmi";

			vN.Export = true;
			// Unlike the status node, alarms are writable and marked ModifyByReset. Their texts
			// are set after FillDigitalNode, so these texts win over any the fill call writes.
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ_WRITE;
			vZ.Code = vO.Code = plc.Code;
            or = GetPin("ALL1");
            zero = GetPin("ALL2");
			FillDigitalNode(ref vO, ref or);
			FillDigitalNode(ref vZ, ref zero);
			vZ.OneText = vO.OneText = "ALL";
            vZ.ZeroText = vO.ZeroText = "__";
            vZ.RightAlign = vO.RightAlign = true;
            vZ.ModifyByReset = vO.ModifyByReset = true;

			vO.StartData = 14;
			vZ.StartData = 21;
			groupNode.AddNode(vN);		// group "alarm status"

		// -------- termici units
			vN = new VariablesNode();
			vO = new PanelVariable();
			vZ = new PanelVariable();
			vN.Variables.Add(vO);
			vN.Variables.Add(vZ);

			BaseNode.Panel_SetPLCCode(ref vN.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref vN.ID, UniqueID);
			// This node is added third but gets sub code 4, while the node added last gets 3. The
			// sub code therefore does not follow the position in the group.
			BaseNode.Panel_SetSubCode(ref vN.ID, 4);

			vN.Name = "T";
			vN.String = "TL";

			vN.Export = true;
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ_WRITE;

            vZ.ModifyByReset = vO.ModifyByReset = true;

			vZ.Code = vO.Code = plc.Code;

			or = GetPin("C1");
			zero = GetPin("C2");
            FillAnalogNode(ref vO, ref or);
            FillAnalogNode(ref vZ, ref zero);
			// The hour counters are analog: range 0 to 10,000,000, formula "Me", unit "h" and no
			// decimal digits.
			vZ.MinValue = vO.MinValue = 0;
			vZ.MaxValue = vO.MaxValue = 10000000;
            vZ.Formula = vO.Formula = "Me";
            vZ.EU = vO.EU = "h";
            vZ.RightAlign = vO.RightAlign = true;
			vZ.Digits = vO.Digits = 0;

			// The analog pair uses StartData 4 and 15 instead of the 14 and 21 used by the digital
			// nodes.
			vO.StartData = 4;
			vZ.StartData = 15;
			groupNode.AddNode(vN);		// group "hour counters"


		// -------- thermo
			vN = new VariablesNode();
			vO = new PanelVariable();
			vZ = new PanelVariable();
			vN.Variables.Add(vO);
			vN.Variables.Add(vZ);

			BaseNode.Panel_SetPLCCode(ref vN.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref vN.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref vN.ID, 3);

            vN.Name = "T";
            vN.String = "Termici";

			vN.Export = true;
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ;
			vZ.Code = vO.Code = plc.Code;
            vZ.OneText = vO.OneText = "ON";
            vZ.ZeroText = vO.ZeroText = "OFF";
            vZ.RightAlign = vO.RightAlign = true;

			// T1 and T2 are the first two pins added by CreateForLibrary.
			or = GetPin("T1");
			zero = GetPin("T2");
			FillDigitalNode(ref vO, ref or);
			FillDigitalNode(ref vZ, ref zero);

			vO.StartData = 14;
			vZ.StartData = 21;
			groupNode.AddNode(vN);		// group "termici status"

		    return groupNode;
		}
	}
}
