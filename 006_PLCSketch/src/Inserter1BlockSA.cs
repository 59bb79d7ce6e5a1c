/*
 * Defines a library block and a static factory that builds a fully set-up instance. The
 * constructor sizes the configuration buffer and sets the run time. The factory replaces the pin
 * list with 23 pins in a fixed order, then sets the shape, name, image, identifier, input and
 * output counts, and alarm flags. Pumps1BlockSA derives from this class and reuses its constructor
 * settings.
 */
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;


#pragma warning disable 0108, 0162 // ignore all mesages relative to "new" keyword and unreachable code

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class Inserter1BlockSA : InserterBlockSA
	{
		public Inserter1BlockSA() : base()
        {
            // CONFIG_BUFFER must be assigned before the next line, which allocates a
            // ConfigurationBuffer of exactly that length (74 bytes).
            this.CONFIG_BUFFER = 74;
            this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            this.PrimitiveModule.ISC = 18;
			TimeToRun = 300;
        }

		public static Inserter1BlockSA CreateForLibrary()
		{			
			Inserter1BlockSA m = new Inserter1BlockSA();

			// A new list replaces any pins set up by the base constructor, so the instance holds
			// only the pins added below, in this order.
			m.Pins = new System.Collections.ArrayList();
			m.Pins.Clear();
			// background caption ("Ab")
			m.Pins.Add(new Pin("X1", Pin.Types.IU, false, 1, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X2", Pin.Types.IU, false, 2, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X3", Pin.Types.IU, false, 3, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X4", Pin.Types.IU, false, 4, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("Ty", Pin.Types.ID, false, 5, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("Tal", Pin.Types.ID, false, 6, 0, Pin.PinType.ANALOG_OUTPUT));
			// background caption
			m.Pins.Add(new Pin("T1", Pin.Types.IU, false, 9, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("T2", Pin.Types.IU, false, 10, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("T3", Pin.Types.IU, false, 11, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("T4", Pin.Types.IU, false, 12, 0, Pin.PinType.ANALOG_OUTPUT));

			// first and last row
			for (int i=0; i<4; i++)
			{
				// Each loop adds four pins with a 1-based suffix. For example, i = 2 gives "C3"
				// with integer arguments 0 and 3. The Y and ALL loops keep the second integer at 6
				// and step the first: Y3 gets 3 and ALL3 gets 11.
				m.Pins.Add(new Pin("C" + (i+1).ToString(), Pin.Types.ID, true,  0, i+1, Pin.PinType.ANALOG_OUTPUT));
			}
			for (int i=0; i<4; i++)
			{
				m.Pins.Add(new Pin("Y" + (i+1).ToString(), Pin.Types.IU, true,  1+i, 6, Pin.PinType.ANALOG_OUTPUT));
			}
			for (int i=0; i<4; i++)
			{
				m.Pins.Add(new Pin("ALL" + (i+1).ToString(), Pin.Types.IU, true, 9+i, 6, Pin.PinType.ANALOG_OUTPUT));
			}
			m.Pins.Add(new Pin("E", Pin.Types.IU, false, 12, 2, Pin.PinType.ANALOG_OUTPUT));

			// Inserter2BlockSA uses the same shape and Identifier 122. The two factories differ
			// only in pins, image and AlarmFeedback.
			m.BlockShape = BlockShapes.Inserter1Shape;

			m.Name = "Inserter?";
			m.ImageResource = "IMG_INSERTER1";
			
			// block configuration
			m.Identifier = 122;
			m.Inputs  = 3;
			m.Outputs = 4;
            m.AlarmFeedback = true;
			m.CountEvents = false;
            m.OnlySetAlarms = true;

			return m;
		}



	}
}
