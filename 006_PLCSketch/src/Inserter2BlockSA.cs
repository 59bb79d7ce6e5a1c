/*
 * Defines a library block whose constructor matches Inserter1BlockSA: a 74-byte configuration
 * buffer, ISC 18 and TimeToRun 300. Its factory builds 24 pins in a fixed order, then sets shape,
 * name, image, identifier and flags. Compared with Inserter1BlockSA, it adds a "Tf" pin, names the
 * second caption group F1–F4 instead of T1–T4, and turns AlarmFeedback off. Pumps2BlockSA derives
 * from this class.
 */
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;


#pragma warning disable 0108, 0162 // ignore all mesages relative to "new" keyword and unreachable code

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class Inserter2BlockSA : InserterBlockSA
	{
		public Inserter2BlockSA() : base()
        {
            // The size must be set first because the following line allocates the buffer from
            // CONFIG_BUFFER.
            this.CONFIG_BUFFER = 74;
            this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            this.PrimitiveModule.ISC = 18;
			TimeToRun = 300;
        }


		public static Inserter2BlockSA CreateForLibrary()
		{			
			Inserter2BlockSA m = new Inserter2BlockSA();

			// Replacing the list discards any pins set up by the base constructor, so the pin
			// order below is the full order of the block.
			m.Pins = new System.Collections.ArrayList();
			m.Pins.Clear();

			// background caption ("Ab")
			m.Pins.Add(new Pin("X1", Pin.Types.IU, false, 1, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X2", Pin.Types.IU, false, 2, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X3", Pin.Types.IU, false, 3, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("X4", Pin.Types.IU, false, 4, 0, Pin.PinType.ANALOG_OUTPUT));

			m.Pins.Add(new Pin("Ty", Pin.Types.ID, false, 5, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("Tal", Pin.Types.ID, false, 6, 0, Pin.PinType.ANALOG_OUTPUT));
			// Tf is the extra pin compared with Inserter1BlockSA. It brings the total to 24 pins:
			// 7 here, 4 F pins, 12 from the loops and the final E.
			m.Pins.Add(new Pin("Tf", Pin.Types.ID, false, 7, 0, Pin.PinType.ANALOG_OUTPUT));

			// background caption
			m.Pins.Add(new Pin("F1", Pin.Types.IU, false, 9, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("F2", Pin.Types.IU, false, 10, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("F3", Pin.Types.IU, false, 11, 0, Pin.PinType.ANALOG_OUTPUT));
			m.Pins.Add(new Pin("F4", Pin.Types.IU, false, 12, 0, Pin.PinType.ANALOG_OUTPUT));

			// first and last row
			for (int i=0; i<4; i++)
			{
				// Example: i = 0 adds "C1" with integer arguments 0 and 1. The Y and ALL loops
				// instead fix the second integer at 6 and use 1+i or 9+i as the first.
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

			m.BlockShape = BlockShapes.Inserter1Shape;

			m.Name = "Inserter?";
			m.ImageResource = "IMG_INSERTER2";

			// block configuration
			m.Identifier = 122;
            // AlarmFeedback is false here, while Inserter1BlockSA sets it to true. The other flags
            // and the input and output counts are the same.
            m.AlarmFeedback = false;
			m.CountEvents = false;
            m.OnlySetAlarms = true;
			m.Inputs  = 3;
			m.Outputs = 4;

			return m;
		}



	}
}
