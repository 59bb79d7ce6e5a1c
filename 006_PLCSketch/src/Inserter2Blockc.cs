/*
 * Defines a block type whose constructor sets up a 66-byte configuration buffer and two numeric
 * settings. Its static factory builds the library template with a full pin set, shape, image,
 * identifier and flags. The factory calls the constructor first, so every template carries both
 * the buffer settings and the pins added afterwards.
 */
namespace PLCSketch
{
	using System.Collections;

	using PLCSketch;

	using RalroVio.Controls;
	using static RalroVio.Controls.Drawable;

	using LorleLor.Serialization;

	using SelriVo.IO;

	[FileVersion("CFG_V01")]
	public class Inserter2Blockc : InserterBlockc
	{
		/// <summary>
		/// The base constructor runs before this body, so the values assigned here replace any the
		/// base class set for the same members.
		/// </summary>
		public Inserter2Blockc() : base()
		{
			CONFIG_BUFFER = 66;
			// The array is allocated after CONFIG_BUFFER is assigned, so its length follows that
			// field, giving 66 bytes here. Changing the size means keeping these two lines
			// together and in this order.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			
			PrimitiveModule.ISC = 18;
			TimeToRun = 300;
		}

		public static Inserter2Blockc CreateForLibrary()
		{
			Inserter2Blockc blk = new Inserter2Blockc();
			// A new list is assigned so the template holds only the pins added below.
			blk.Pins = new ArrayList();

			blk.Pins.Clear();

			// The third argument splits the pins into two groups. It is false for X1 to X4, Ty,
			// Tal, Tf, F1 to F4 and E, and true for C1 to C4, Y1 to Y4 and ALL1 to ALL4.
			blk.Pins.Add(new Pin("X1"	, Pin.Types.PIN_DIGITAL	, false,  1, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("X2"	, Pin.Types.PIN_DIGITAL	, false,  2, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("X3"	, Pin.Types.PIN_DIGITAL	, false,  3, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("X4"	, Pin.Types.PIN_DIGITAL	, false,  4, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Ty"	, Pin.Types.PIN_ANALOG	, false,  5, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Tal"	, Pin.Types.PIN_ANALOG	, false,  6, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Tf"	, Pin.Types.PIN_ANALOG	, false,  7, 0	, Pin.PinType.NORMAL));
															
			blk.Pins.Add(new Pin("F1"	, Pin.Types.PIN_DIGITAL	, false,  9, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("F2"	, Pin.Types.PIN_DIGITAL	, false, 10, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("F3"	, Pin.Types.PIN_DIGITAL	, false, 11, 0	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("F4"	, Pin.Types.PIN_DIGITAL	, false, 12, 0	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("C1"	, Pin.Types.PIN_ANALOG	, true , 0, 1	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("C2"	, Pin.Types.PIN_ANALOG	, true , 0, 2	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("C3"	, Pin.Types.PIN_ANALOG	, true , 0, 3	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("C4"	, Pin.Types.PIN_ANALOG	, true , 0, 4	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("Y1"	, Pin.Types.PIN_DIGITAL	, true ,  1, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Y2"	, Pin.Types.PIN_DIGITAL	, true ,  2, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Y3"	, Pin.Types.PIN_DIGITAL	, true ,  3, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("Y4"	, Pin.Types.PIN_DIGITAL	, true ,  4, 6	, Pin.PinType.NORMAL));

			blk.Pins.Add(new Pin("ALL1"	, Pin.Types.PIN_DIGITAL	, true ,  9, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL2"	, Pin.Types.PIN_DIGITAL	, true , 10, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL3"	, Pin.Types.PIN_DIGITAL	, true , 11, 6	, Pin.PinType.NORMAL));
			blk.Pins.Add(new Pin("ALL4"	, Pin.Types.PIN_DIGITAL	, true , 12, 6	, Pin.PinType.NORMAL));

			// E is added last, after the true-flagged pins. It is the only false-flagged pin whose
			// fifth argument is not 0.
			blk.Pins.Add(new Pin("E"	, Pin.Types.PIN_DIGITAL	, false, 12, 2	, Pin.PinType.NORMAL));

			blk.BlockShape = Drawable.BlockShapes.Inserter3; 
			blk.Name = "Inserter?";
			blk.ImageResource = "IMG_INSERTER2";
			// The Pumps1Blockc and Pumps2Blockc factories set the same identifier, 122.
			blk.Identifier = 122; 
			blk.AlarmFeedback = false; 		
			blk.CountEvents = false; 
			blk.OnlySetAlarms = true;
			blk.Inputs = 3; 								// Number of inputs
			blk.Outputs = 4; 								// Number of outputs

			return blk;
		}
	}//Class
}//Namespace
