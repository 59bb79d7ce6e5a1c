/*
 * Builds an inverter using the gate block's layout. Input A is wired to both gate inputs under a
 * fixed AND code, and Y's shape decides whether byte 8 carries the 0x10 flag.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using CalvoRix;
using CalvoRix.IO;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class NotBitBlockStandAlone : LogicGateBlockStandAlone
	{

        /// <summary>
        /// Sets no Help pages or TimeToRun, so the base constructor's logic-operator pages and its
        /// value of 100 remain.
        /// </summary>
        public NotBitBlockStandAlone()
            : base()
		{
            MaxPacked = CONFIG_MAXPORTS;
			PrimitiveModule.ISC = 2;
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime =  0;
			StackSegment = 0;
		}

        #region methods

        /// <summary>
        /// Y starts in the LowBitHigh shape. Assigning GateType runs the override below, which
        /// writes the AND code and selects IMG_NOT.
        /// </summary>
        public static NotBitBlockStandAlone CreateForLibrary()
        {
            NotBitBlockStandAlone myBlock = new NotBitBlockStandAlone();
            
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("A", Pin.Types.Bit, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.LowBitHigh));
            myBlock.BlockShape = Drawable.BlockShapes.NoConnector;
            myBlock.Name = "Not?";
            myBlock.GateType = GateTypes.AND;
			return myBlock;
		}

        /// <summary>
        /// Example from a fresh buffer: 0x00 | 0x01 = 0x01, then a LowBitHigh Y gives 0x11. Since A
        /// feeds both inputs, A AND A equals A.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Set specific AND Gate
            PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x01);
            Pin pin = GetPin("A");

            AddressA = pin.AbsoluteAddress;
            AddressB = pin.AbsoluteAddress;
            MaskA = pin.Bit;
            MaskB = pin.Bit;

            pin = GetPin("Y");
            AddressY = pin.AbsoluteAddress;
            MaskY = pin.Bit;

            // With any other shape the 0x10 flag is cleared, so a flag set earlier does not stay in
            // byte 8.
            if (pin.Shape == Pin.PinType.LowBitHigh)
                PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x10);
            else
                PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & 0xEF);
        }  

        #endregion

        #region Properties

        /// <summary>
        /// The value passed is ignored: the setter always writes the AND code into the low two
        /// bits, and the getter always reports AND.
        /// </summary>
        public override GateTypes GateType
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[8] = (Byte)((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x01);
                ImageResource = "IMG_NOT";
            }
            get
            {
                return GateTypes.AND;
            }
        } 

        #endregion    
    }
}
