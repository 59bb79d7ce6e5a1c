/*
 * Defines a block type built on Inserter1Blockc. A static factory creates its library template
 * with two pins of each kind, and an override builds the operator-panel tree for a block instance.
 * GenerateNodeforDisplay derives every node ID from the owning PLC's UniqueID, this block's
 * UniqueID and a sub code. It then hangs four nodes, each holding two variables, under one group:
 * state, alarms, counters and T inputs. Each panel variable is bound to a pin fetched by name, so
 * those names must match the ones the factory assigns.
 */
namespace PLCSketch
{
	using System;
	using LorleLor.Serialization;
	using PLCSketch;
	using RalroVio.Controls;
	using static RalroVio.Controls.Drawable;
	using System.Collections;
	
	[FileVersion("CFG_V01")]
	public class Pumps1Blockc : Inserter1Blockc
	{
		/// <summary>
		/// The body is empty, so construction relies on the implicit call to the Inserter1Blockc
		/// constructor.
		/// </summary>
		public Pumps1Blockc() {	}

		public static Pumps1Blockc CreateForLibrary()
		{
			Pumps1Blockc blk = new Pumps1Blockc();
			// A new list is assigned so the template holds only the pins added below.
			blk.Pins = new ArrayList();

			blk.Pins.Clear();
			// T1, T2, E, Ty and Tal take false as the third argument. C1, C2, Y1, Y2, ALL1 and
			// ALL2 take true.
			blk.Pins.Add(new Pin("T1"	, Pin.Types.PIN_DIGITAL	, false,  0, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("T2"	, Pin.Types.PIN_DIGITAL	, false,  1, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("E"	, Pin.Types.PIN_DIGITAL	, false,  3, 0	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("C1"	, Pin.Types.PIN_ANALOG	, true ,  3, 2	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("C2"	, Pin.Types.PIN_ANALOG	, true ,  3, 3	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("Y1"	, Pin.Types.PIN_DIGITAL	, true ,  0, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Y2"	, Pin.Types.PIN_DIGITAL	, true ,  1, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL1"	, Pin.Types.PIN_DIGITAL	, true ,  2, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL2"	, Pin.Types.PIN_DIGITAL	, true ,  3, 6	, Pin.PinType.NORMAL));

			// Ty and Tal are added after the true-flagged pins. GenerateNodeforDisplay creates no
			// panel variable for them or for E.
			blk.Pins.Add(new Pin("Ty"	, Pin.Types.PIN_ANALOG	, false,  0, 2	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Tal"	, Pin.Types.PIN_ANALOG	, false,  0, 3	, Pin.PinType.NORMAL));

			blk.BlockShape = Drawable.BlockShapes.Inserter2; 
			blk.Name = "Pumps?";
			blk.ImageResource = "IMG_PUMPS1";
			blk.Identifier = 122;

			blk.Inputs = 1; 								// Number of inputs
			blk.Outputs = 2; 								// Number of outputs

			// Pumps2Blockc sets AlarmFeedback to false, while this block sets it to true. The
			// shape, name, identifier and input/output counts are the same in both.
			blk.AlarmFeedback = true;						// Alarm Feedback
			blk.CountEvents = false;						// Do not count events
			blk.OnlySetAlarms = true;
			
			return blk;
		}

		public override GroupNode GenerateNodeforDisplay(PLC plc)
		{	
			GroupNode 		groupNode;
			VariablesNode 	variablesNode;

			PanelVariable 	panelVar1;
			PanelVariable 	panelVar2;
			
			Pin pin1;
			Pin pin2;
			 
			//--------------------------------------
			// Create group node for Panel
			//--------------------------------------
			groupNode = new GroupNode();
			// Any Remark other than the exact empty string goes through SetDisplayString, and by
			// C# string comparison that includes null. Only an empty Remark falls back to the
			// block Name.
			if (Remark != "") 
			{
				groupNode.SetDisplayString(Remark, false);
			}
			else
			{
				groupNode.String = Name;
			}
			// Every ID combines three codes: PLC, block and sub code. For a PLC with UniqueID p
			// and a block u, the IDs are (p,u,0) for the group, (p,u,1) for state, (p,u,2) for
			// alarms, (p,u,4) for counters and (p,u,3) for the T inputs. Only the sub code tells
			// the children apart.
			BaseNode.Panel_SetPLCCode(ref groupNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref groupNode.ID, UniqueID);				// Sets a unique ID for the block
			BaseNode.Panel_SetSubCode(ref groupNode.ID, 0);
			groupNode.Category  = BaseNode.Categories.PUMPS;
			//--------------------------------------
			// Create Variable node for Panel
			//--------------------------------------
			variablesNode = new VariablesNode();
			panelVar1 = new PanelVariable();
			panelVar2 = new PanelVariable();
			variablesNode.Variables.Add(panelVar1);
			variablesNode.Variables.Add(panelVar2);
			
			BaseNode.Panel_SetPLCCode(ref variablesNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref variablesNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref variablesNode.ID, 1);
			
			variablesNode.Name = "Y";
			variablesNode.String = "Stato";
			variablesNode.Export = true;
			
			// The state variables are read-only on the panel and are labelled ON and OFF.
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.READ;
			panelVar1.Code = panelVar2.Code = plc.Code;
			
			panelVar1.OneText    = panelVar2.OneText = "ON";
			panelVar1.ZeroText   = panelVar2.ZeroText = "OFF";
			panelVar1.RightAlign = panelVar2.RightAlign = true;

			// GetPin looks up pins by the names CreateForLibrary gives them, so renaming a pin
			// there means changing these strings too.
			pin1 = GetPin("Y1");
			pin2 = GetPin("Y2");

			FillDigitalNode(ref panelVar1, ref pin1);
			FillDigitalNode(ref panelVar2, ref pin2);
			
			// The pair 14 and 21 is repeated in all three digital nodes of this method. A change
			// to it must be made in each of them.
			panelVar1.StartData	= 14;
			panelVar2.StartData	= 21;
			
			groupNode.AddNode(variablesNode);
			//--------------------------------------
			// Create Variable node ALL
			//--------------------------------------
			variablesNode = new VariablesNode();
			panelVar1 = new PanelVariable();
			panelVar2 = new PanelVariable();
			variablesNode.Variables.Add(panelVar1);
			variablesNode.Variables.Add(panelVar2);
			
			BaseNode.Panel_SetPLCCode(ref variablesNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref variablesNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref variablesNode.ID, 2);
			
			variablesNode.Name = "A";
			variablesNode.String = "Allarmi";
			variablesNode.Export = true;
			
			// The alarm variables can be modified and have ModifyByReset set. The state and
			// T-input variables are read-only.
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.MODIFY;
			panelVar1.Code = panelVar2.Code = plc.Code;
			
			pin1 = GetPin("ALL1");
			pin2 = GetPin("ALL2");
			
			FillDigitalNode(ref panelVar1, ref	pin1);
			FillDigitalNode(ref panelVar2, ref	pin2);
			
			// These texts are assigned after FillDigitalNode, so they override anything that call
			// writes to the same fields.
			panelVar1.OneText    = panelVar2.OneText    = "ALL";
			panelVar1.ZeroText   = panelVar2.ZeroText   = "__";
			panelVar1.RightAlign = panelVar2.RightAlign = true;

			panelVar1.ModifyByReset = panelVar2.ModifyByReset = true;
			
			panelVar1.StartData	= 14;
			panelVar2.StartData	= 21;
			
			groupNode.AddNode(variablesNode);
			//---------------------------------------
			// Create Variable node TL
			//---------------------------------------
			variablesNode = new VariablesNode();
			panelVar1 = new PanelVariable();
			panelVar2 = new PanelVariable();
			variablesNode.Variables.Add(panelVar1);
			variablesNode.Variables.Add(panelVar2);
			
			BaseNode.Panel_SetPLCCode(ref variablesNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref variablesNode.ID, UniqueID);
			// This node takes sub code 4 although it is added third. The node added after it takes
			// 3, so sub codes do not follow insertion order.
			BaseNode.Panel_SetSubCode(ref variablesNode.ID, 4);
			
			variablesNode.Name = "T";
			variablesNode.String = "TL";
			variablesNode.Export = true;
			
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.MODIFY;
			panelVar1.ModifyByReset = panelVar2.ModifyByReset = true;
			panelVar1.Code = panelVar2.Code = plc.Code;
			
			pin1 = GetPin("C1");
			pin2 = GetPin("C2");
			
			FillAnalogNode(ref panelVar1, ref pin1);
			FillAnalogNode(ref panelVar2, ref pin2);

			// The counter values are limited to the range 0 to 10,000,000 and shown with unit h
			// and no decimal digits. Like the alarms, they can be modified by reset.
			panelVar1.MinValue = panelVar2.MinValue = 0.0; 
			panelVar1.MaxValue = panelVar2.MaxValue = 10000000.0;
			panelVar1.Formula  = panelVar2.Formula  = "Me";
			panelVar1.EU       = panelVar2.EU       = "h";
			panelVar1.RightAlign = panelVar2.RightAlign = true;
			panelVar1.Digits   = panelVar2.Digits   = 0;
			
			// The counters use StartData 4 and 15, not the 14 and 21 used by the digital nodes.
			panelVar1.StartData	= 4;
			panelVar2.StartData	= 15;

			groupNode.AddNode(variablesNode);
			//--------------------------------------
			// Create Variable node for thermal inputs
			//--------------------------------------
			variablesNode = new VariablesNode();
			panelVar1 = new PanelVariable();
			panelVar2 = new PanelVariable();
			variablesNode.Variables.Add(panelVar1);
			variablesNode.Variables.Add(panelVar2);
			
			BaseNode.Panel_SetPLCCode(ref variablesNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref variablesNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref variablesNode.ID, 3);
			// This node shares the Name T with the counter node. The two are told apart by sub
			// code (3 versus 4) and by String.
			variablesNode.Name = "T";
			variablesNode.String = "Termici";
			variablesNode.Export = true;
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.READ;
			panelVar1.Code     = panelVar2.Code = plc.Code;
			panelVar1.OneText     = panelVar2.OneText = "ON";
			panelVar1.ZeroText    = panelVar2.ZeroText = "OFF";
			panelVar1.RightAlign  = panelVar2.RightAlign = true;
			
			// Only T1 and T2 are bound here. Ty, Tal and E get no panel variable anywhere in this
			// method.
			pin1 = GetPin("T1");
			pin2 = GetPin("T2");

			FillDigitalNode(ref panelVar1, ref pin1);
			FillDigitalNode(ref panelVar2, ref pin2);
			
			panelVar1.StartData	= 14;
			panelVar2.StartData	= 21;
			
			// Child nodes end up under the group in this order: state, alarms, counters, T inputs.
			groupNode.AddNode(variablesNode);
			//---------------------------------------
			return groupNode;
			//---------------------------------------
		}//Func
	}//Class
}//Namespace
