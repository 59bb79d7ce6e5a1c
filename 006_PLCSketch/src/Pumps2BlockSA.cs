/*
 * Defines a pump block that inherits the Inserter2BlockSA constructor and builds its own 12-pin
 * set and display tree. It mirrors Pumps1BlockSA with three differences: an extra "Tf" pin, F1/F2
 * in place of T1/T2, and AlarmFeedback off. GenerateNodeforDisplay looks up pins by name (Y1, Y2,
 * ALL1, ALL2, C1, C2, F1, F2), so renaming a pin in the factory breaks that lookup. The result is
 * a group node with four child variable nodes of two panel variables each.
 */
using System;

using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class Pumps2BlockSA : Inserter2BlockSA
	{
		/// <summary>
		/// base() runs the Inserter2BlockSA constructor, which sets the 74-byte configuration
		/// buffer, ISC 18 and TimeToRun 300.
		/// </summary>
		public Pumps2BlockSA() : base()
        {
		}
	
		/// <summary>
		/// This method hides the inherited factory. A call through the Inserter2BlockSA type builds
		/// an inserter instead of this pump block.
		/// </summary>
		public new static Pumps2BlockSA CreateForLibrary()
		{			
			Pumps2BlockSA m = new Pumps2BlockSA();

			m.Pins = new System.Collections.ArrayList();
			m.Pins.Clear();

			// pump number
			m.Pins.Add(new Pin("F1", Pin.Types.IU, false, 0, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("F2", Pin.Types.IU, false, 1, 0, Pin.PinType.ANALOG_OUTPUT));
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
			// Tf is the twelfth pin and the only one not present in Pumps1BlockSA.
			m.Pins.Add(new Pin("Tf", Pin.Types.ID, false, 0, 4, Pin.PinType.ANALOG_OUTPUT));

            // This factory builds its own instance rather than calling
            // Inserter2BlockSA.CreateForLibrary, so the flag has to be set here as well.
            m.AlarmFeedback = false;

			m.BlockShape = BlockShapes.Pumps1Shape;
			m.Name = "Pumps?";
			m.ImageResource = "IMG_PUMPS2";
			
			// block configuration
			m.Identifier = 122;
			m.Inputs  = 1;
			m.Outputs = 2;
			m.CountEvents = false;
            m.OnlySetAlarms = true;

			return m;
		}
	
		public override GroupNode GenerateNodeforDisplay(PLC plc)
		{
			GroupNode groupNode = new GroupNode();

			// A non-empty Remark is shown as the caption. Otherwise the block Name is used.
			if (Remark != "")
			{
				groupNode.SetDisplayString(Remark, false);
			}
			else
			{
				groupNode.String = Name; 
			}

			// The group ID combines the PLC's UniqueID, this block's UniqueID and sub code 0. Each
			// child below uses the same first two parts with its own sub code.
			BaseNode.Panel_SetPLCCode(ref groupNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref groupNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref groupNode.ID, 0);

			groupNode.Category =  BaseNode.Categories.PUMPS;

			// ------- status
			VariablesNode vN = new VariablesNode();
			PanelVariable vO = new PanelVariable();
			PanelVariable vZ = new PanelVariable();
			// Each node holds a pair of variables: vO for the pin ending in 1 and vZ for the pin
			// ending in 2.
			vN.Variables.Add(vO);
			vN.Variables.Add(vZ);

			BaseNode.Panel_SetPLCCode(ref vN.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref vN.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref vN.ID, 1);

			vN.Name = "Y";
			vN.String = "Stato";
			vN.Export = true;


			// Status is read-only. Each chained assignment sets the same value on both variables.
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ;
			vZ.Code = vO.Code = plc.Code;
            vZ.OneText = vO.OneText = "ON";
            vZ.ZeroText = vO.ZeroText = "OFF";
            vZ.RightAlign = vO.RightAlign = true;

			Pin or = GetPin("Y1");
			Pin zero = GetPin("Y2");
			FillDigitalNode(ref vO, ref or);
			FillDigitalNode(ref vZ, ref zero);

			// StartData is set after the fill calls, so these values (14 and 21) are the ones that
			// remain.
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
			// Alarm variables are writable and marked ModifyByReset, unlike the read-only status
			// pair.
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
			// This node is the third one added but carries sub code 4, and the last node carries
			// 3.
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
			// The counters range from 0 to 10,000,000 hours, use formula "Me" and show no decimal
			// digits.
			vZ.MinValue = vO.MinValue = 0;
			vZ.MaxValue = vO.MaxValue = 10000000;
            vZ.Formula = vO.Formula = "Me";
            vZ.EU = vO.EU = "h";
            vZ.RightAlign = vO.RightAlign = true;
			vZ.Digits = vO.Digits = 0;

			// Analog StartData values are 4 and 15, unlike the 14 and 21 used by the digital
			// pairs.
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
            // This node shows the F1/F2 pins under the caption "FB", where Pumps1BlockSA shows
            // T1/T2 as "Termici". The sub code stays 3.
            vN.String = "FB";

			vN.Export = true;
			vZ.AccessRights = vO.AccessRights = HMI.AccessRights.READ;
			vZ.Code = vO.Code = plc.Code;
            vZ.OneText = vO.OneText = "ON";
            vZ.ZeroText = vO.ZeroText = "OFF";
            vZ.RightAlign = vO.RightAlign = true;

			or = GetPin("F1");
			zero = GetPin("F2");
			FillDigitalNode(ref vO, ref or);
			FillDigitalNode(ref vZ, ref zero);

			vO.StartData = 14;
			vZ.StartData = 21;
			groupNode.AddNode(vN);		// group "feedback status"

		    return groupNode;
		}
	}
}
