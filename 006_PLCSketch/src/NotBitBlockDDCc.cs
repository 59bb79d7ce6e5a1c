/*
 * Inverts one bit. Input A feeds both AND slots, and Y is created with the Negated shape, so flag
 * 0x10 makes Y the inverse of A. The GateType override always reads AND and forces code 0x01 on
 * write.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Design;
namespace PLCSketch
{
    [FileVersion("CFG_V01")]
	public class NotBitBlockDDCc : LogicGateBlockDDCc
	{
        public override GateTypes GateType { get { return GateTypes.AND; } set { PrimitiveModule.ConfigurationBuffer[0] &= 0xfc; PrimitiveModule.ConfigurationBuffer[0] |= 0x01; ImageResource = "IMG_NOT"; } }
        public NotBitBlockDDCc() : base()
		{
            MaxPacked = CONFIG_MAXPORTS;
            PrimitiveModule.ISC = 2;
            PrimitiveModule.ConfigurationBuffer = new Byte[11];
            Mask = 0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
		}

		public static NotBitBlockDDCc CreateForLibrary()
		{
            NotBitBlockDDCc gate = new NotBitBlockDDCc();
			gate.Pins=new System.Collections.ArrayList();
			gate.Pins.Clear();
            gate.Pins.Add(new Pin("A", Pin.Types.Bit, false, 1, 0, Pin.PinType.Simple));
            gate.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.Negated));
			
			gate.BlockShape=Drawable.BlockShapes.DiamondShape;
			gate.Name="Not?";
			gate.GateType=GateTypes.AND;
			return gate;
		}

        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Byte 0 is reset first, so output-mode flags and any old negation bits are dropped on
            // every analysis. Only the AND code and, if Y is still negated, 0x10 remain.
            PrimitiveModule.ConfigurationBuffer[0] = 0;
            PrimitiveModule.ConfigurationBuffer[0] |= 0x01;

            Pin pina = GetPin("A");
            AddressA = pina.AbsoluteAddress;
            // Feeding A into both AND inputs yields A itself, and the Y negation then inverts it.
            AddressB = pina.AbsoluteAddress;
            MaskA = pina.Bit;
            MaskB = pina.Bit;

            Pin pin = GetPin("Y");
            AddressY = pin.AbsoluteAddress;
            MaskY = pin.Bit;
            // If the Y shape is changed to Simple, 0x10 stays clear and the block copies A instead
            // of inverting it.
            if (pin.Shape == Pin.PinType.Negated)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
        }

    }
}
