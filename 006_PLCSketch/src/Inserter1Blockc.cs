/*
 * Defines the first inserter variant. Its constructor allocates a 66-byte configuration buffer.
 * CreateForLibrary builds a library instance by adding all the named pins first, then setting the
 * inherited Inputs, Outputs and flag properties. That order matters: those setters write bits into
 * byte 0 of the buffer allocated in the constructor, and they fetch pins by name to show or hide
 * them, so both the buffer and the pins must exist beforehand.
 */
namespace PLCSketch {
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class Inserter1Blockc : InserterBlockc {

        public Inserter1Blockc() {
            // 66 bytes covers offsets 0 to 65, and 65 (the X4 mask) is the highest offset any
            // base-class setter writes. It also equals the longest slice GetConfigurationBuffer
            // copies: 10 + 14 x 4 outputs, with no trim. It must be set before the allocation on
            // the next line.
            this.CONFIG_BUFFER = 66;
            this.PrimitiveModule.ConfigurationBuffer = new byte[this.CONFIG_BUFFER];

            this.PrimitiveModule.ISC = 18;

            TimeToRun = 300;
        }

        /// <summary>
        /// The new modifier hides the base CreateForLibrary rather than overriding it, so the
        /// static type named at the call decides which factory runs.
        /// </summary>
        public new static Inserter1Blockc CreateForLibrary() {
            Inserter1Blockc block = new Inserter1Blockc();
            // Every pin must be added before the Inputs and Outputs assignments below, because
            // those setters call GetPin by name and dereference the result without a null check.
            block.Pins = new System.Collections.ArrayList();

            block.Pins.Clear();

            block.Pins.Add(new RalroVio.Controls.Pin("X1", RalroVio.Controls.Pin.Types.InputBitPin, false, 1, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("X2", RalroVio.Controls.Pin.Types.InputBitPin, false, 2, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("X3", RalroVio.Controls.Pin.Types.InputBitPin, false, 3, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("X4", RalroVio.Controls.Pin.Types.InputBitPin, false, 4, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("Ty", RalroVio.Controls.Pin.Types.Number, false, 5, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("Tal", RalroVio.Controls.Pin.Types.Number, false, 6, 0, RalroVio.Controls.Pin.PinType.Digital));

            block.Pins.Add(new RalroVio.Controls.Pin("T1", RalroVio.Controls.Pin.Types.InputBitPin, false, 9, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("T2", RalroVio.Controls.Pin.Types.InputBitPin, false, 10, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("T3", RalroVio.Controls.Pin.Types.InputBitPin, false, 11, 0, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("T4", RalroVio.Controls.Pin.Types.InputBitPin, false, 12, 0, RalroVio.Controls.Pin.PinType.Digital));

            block.Pins.Add(new RalroVio.Controls.Pin("C1", RalroVio.Controls.Pin.Types.Number, true, 0, 1, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("C2", RalroVio.Controls.Pin.Types.Number, true, 0, 2, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("C3", RalroVio.Controls.Pin.Types.Number, true, 0, 3, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("C4", RalroVio.Controls.Pin.Types.Number, true, 0, 4, RalroVio.Controls.Pin.PinType.Digital));

            block.Pins.Add(new RalroVio.Controls.Pin("Y1", RalroVio.Controls.Pin.Types.InputBitPin, true, 1, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("Y2", RalroVio.Controls.Pin.Types.InputBitPin, true, 2, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("Y3", RalroVio.Controls.Pin.Types.InputBitPin, true, 3, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("Y4", RalroVio.Controls.Pin.Types.InputBitPin, true, 4, 6, RalroVio.Controls.Pin.PinType.Digital));

            block.Pins.Add(new RalroVio.Controls.Pin("ALL1", RalroVio.Controls.Pin.Types.InputBitPin, true, 9, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("ALL2", RalroVio.Controls.Pin.Types.InputBitPin, true, 10, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("ALL3", RalroVio.Controls.Pin.Types.InputBitPin, true, 11, 6, RalroVio.Controls.Pin.PinType.Digital));
            block.Pins.Add(new RalroVio.Controls.Pin("ALL4", RalroVio.Controls.Pin.Types.InputBitPin, true, 12, 6, RalroVio.Controls.Pin.PinType.Digital));

            // The Enable property shows or hides this pin. When it is hidden,
            // AnalyzePinAndFillCfgBuffer points it at the dummy true address.
            block.Pins.Add(new RalroVio.Controls.Pin("E", RalroVio.Controls.Pin.Types.InputBitPin, false, 12, 2, RalroVio.Controls.Pin.PinType.Digital));

            block.BlockShape = RalroVio.Controls.Drawable.BlockShapes.RoundedFunctionControl;
            block.Name = "Inserter?";
            block.ImageResource = "IMG_INSERTER1";
            block.Identifier = 122;

            // Inputs 3 hides X4, and Outputs 4 shows all the Y, ALL, C and T pins. With the flags
            // below, byte 0 ends as 0x08 | 0x03 | 0x20 | 0x10 = 0x3B: CountEvents 0x40 is cleared
            // and Auto3AM 0x80 stays zero from the new array. Because Inputs is below Outputs,
            // GetConfigurationBuffer will return 63 bytes.
            block.Inputs = 3;
            block.Outputs = 4;
            block.AlarmFeedback = true;
            block.CountEvents = false;
            block.OnlySetAlarms = true;

            return block;
        }
    }
}
