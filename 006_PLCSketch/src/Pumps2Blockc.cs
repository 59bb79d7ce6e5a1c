/*
 * Defines a block type built on Inserter2Blockc. Through the implicit base constructor call, each
 * instance gets that class's 66-byte configuration buffer, ISC 18 and TimeToRun 300. A static
 * factory builds a library template with its own two-channel pin set. GenerateNodeforDisplay
 * builds the operator-panel tree: one group and four nodes, each holding two variables, for state,
 * alarms, counters and feedback inputs. Node IDs combine the PLC's UniqueID, this block's UniqueID
 * and a sub code, and each panel variable is bound to a pin looked up by a name the factory
 * assigns.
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
	public class Pumps2Blockc : Inserter2Blockc
	{
		/// <summary>
		/// The body is empty, but the implicit base() call still runs the Inserter2Blockc
		/// constructor, which sizes the configuration buffer.
		/// </summary>
		public Pumps2Blockc() {	}

		/// <summary>
		/// This factory does not call Inserter2Blockc.CreateForLibrary. It builds its own pin list,
		/// so none of that template's X, F3, F4, C3, C4, Y3, Y4, ALL3 or ALL4 pins appear here.
		/// </summary>
		public static Pumps2Blockc CreateForLibrary()
		{
			Pumps2Blockc blk = new Pumps2Blockc();
			blk.Pins = new ArrayList();

			blk.Pins.Clear();
			// F1, F2, E, Ty, Tal and Tf take false as the third argument, and C1, C2, Y1, Y2, ALL1
			// and ALL2 take true. Compared with Pumps1Blockc, F1 and F2 replace T1 and T2, and Tf
			// is added.
			blk.Pins.Add(new Pin("F1"	, Pin.Types.PIN_DIGITAL	, false,  0, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("F2"	, Pin.Types.PIN_DIGITAL	, false,  1, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("E"	, Pin.Types.PIN_DIGITAL	, false,  3, 0	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("C1"	, Pin.Types.PIN_ANALOG	, true ,  3, 2	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("C2"	, Pin.Types.PIN_ANALOG	, true ,  3, 3	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("Y1"	, Pin.Types.PIN_DIGITAL	, true ,  0, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Y2"	, Pin.Types.PIN_DIGITAL	, true ,  1, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL1"	, Pin.Types.PIN_DIGITAL	, true ,  2, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL2"	, Pin.Types.PIN_DIGITAL	, true ,  3, 6	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("Ty"	, Pin.Types.PIN_ANALOG	, false,  0, 2	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Tal"	, Pin.Types.PIN_ANALOG	, false,  0, 3	, Pin.PinType.NORMAL));
			// Tf sits below Ty and Tal. None of these three, nor E, gets a panel variable in
			// GenerateNodeforDisplay.
			blk.Pins.Add(new Pin("Tf"	, Pin.Types.PIN_ANALOG	, false,  0, 4	, Pin.PinType.NORMAL));

			// This block sets AlarmFeedback to false, while Pumps1Blockc sets it to true. The two
			// share the shape, name, identifier and input/output counts, but not the image
			// resource.
			blk.AlarmFeedback = false;						// Alarm Feedback
			blk.BlockShape = Drawable.BlockShapes.Inserter2; 
			blk.Name = "Pumps?";
			blk.ImageResource = "IMG_PUMPS2";
			blk.Identifier = 122; 

			blk.Inputs = 1; 								// Number of inputs
			blk.Outputs = 2; 								// Number of outputs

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
			// Any Remark other than the exact empty string, null included, takes the first branch.
			// Only an empty Remark falls back to Name.
			if (Remark != "") 
			{
				groupNode.SetDisplayString(Remark, false);
			}
			else
			{
				groupNode.String = Name;
			}
			// The group takes sub code 0 and the children take 1, 2, 4 and 3 in the order they are
			// added. All of them share the PLC code from plc.UniqueID and the block code from
			// UniqueID.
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
			
			// The state variables are read-only and are labelled ON and OFF.
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.READ;
			panelVar1.Code = panelVar2.Code = plc.Code;
			
			panelVar1.OneText    = panelVar2.OneText = "ON";
			panelVar1.ZeroText   = panelVar2.ZeroText = "OFF";
			panelVar1.RightAlign = panelVar2.RightAlign = true;

			// These names must match the pins the factory creates. Renaming Y1 or Y2 there means
			// changing these lookups.
			pin1 = GetPin("Y1");
			pin2 = GetPin("Y2");

			FillDigitalNode(ref panelVar1, ref pin1);
			FillDigitalNode(ref panelVar2, ref pin2);
			
			// The same StartData pair, 14 and 21, is used for the state, alarm and feedback nodes.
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
			
			variablesNode.Name   = "A";
			variablesNode.String = "Allarmi";
			variablesNode.Export = true;
			
			// The alarms can be modified and cleared through ModifyByReset. The state and feedback
			// nodes stay read-only.
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.MODIFY;
			panelVar1.Code = panelVar2.Code = plc.Code;
			
			pin1 = GetPin("ALL1");
			pin2 = GetPin("ALL2");
			
			FillDigitalNode(ref panelVar1, ref	pin1);
			FillDigitalNode(ref panelVar2, ref	pin2);
			
			// Assigned after FillDigitalNode, so these texts override whatever that call may write
			// to the same fields.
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
			// Sub code 4 goes to this third node, and 3 goes to the feedback node that follows it.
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

			// The counters use the range 0 to 10,000,000, the unit h and no decimal digits, and
			// they can be reset from the panel.
			panelVar1.MinValue = panelVar2.MinValue = 0.0; 
			panelVar1.MaxValue = panelVar2.MaxValue = 10000000.0;
			panelVar1.Formula  = panelVar2.Formula  = "Me";
			panelVar1.EU       = panelVar2.EU       = "h";
			panelVar1.RightAlign = panelVar2.RightAlign = true;
			panelVar1.Digits   = panelVar2.Digits   = 0;
			
			// The counters use StartData 4 and 15, not the 14 and 21 pair of the digital nodes.
			panelVar1.StartData	= 4;
			panelVar2.StartData	= 15;

			groupNode.AddNode(variablesNode);
			//--------------------------------------
			// Create Variable node for feedback inputs
			//--------------------------------------
			variablesNode = new VariablesNode();
			
			panelVar1 = new PanelVariable();
			panelVar2 = new PanelVariable();
			variablesNode.Variables.Add(panelVar1);
			variablesNode.Variables.Add(panelVar2);
			
			BaseNode.Panel_SetPLCCode(ref variablesNode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref variablesNode.ID, UniqueID);
			BaseNode.Panel_SetSubCode(ref variablesNode.ID, 3);
			
			// This node shares the Name T with the counter node. Sub code 3 and the String FB set
			// it apart.
			variablesNode.Name = "T";
			variablesNode.String = "FB";
			variablesNode.Export = true;
			
			panelVar1.AccessRights = panelVar2.AccessRights = HMI.AccessRights.READ;
			panelVar1.Code     = panelVar2.Code = plc.Code;
			panelVar1.OneText     = panelVar2.OneText = "ON";
			panelVar1.ZeroText    = panelVar2.ZeroText = "OFF";
			panelVar1.RightAlign  = panelVar2.RightAlign = true;
			
			// Where Pumps1Blockc binds T1 and T2 in this node, this class binds the feedback pins
			// F1 and F2.
			pin1 = GetPin("F1");
			pin2 = GetPin("F2");

			FillDigitalNode(ref panelVar1, ref pin1);
			FillDigitalNode(ref panelVar2, ref pin2);
			
			// Ty, Tal, Tf and E are never bound in this method, so only the Y, ALL, C and F pins
			// reach the panel.
			panelVar1.StartData	= 14;
			panelVar2.StartData	= 21;
			
			
			groupNode.AddNode(variablesNode);
			//---------------------------------------
			return groupNode;
			//---------------------------------------
		}//Func
	}//Class
}//Namespace
