/*
 * Copies one bit from X to Y by reusing the gate layout. X's address and mask fill both the A and
 * B slots of an AND, so the result equals X, inverted when Y has the Negated shape. The GateType
 * override always reads AND, and its setter forces code 0x01. CreateForLibrary sets the image
 * after construction without calling that setter, so IMG_MOVE stays.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Design;
namespace PLCSketch
{
    [FileVersion("CFG_V01")]
	public class MoveBitBlockDDCc : LogicGateBlockDDCc
	{
        public override GateTypes GateType { get { return GateTypes.AND; } set { PrimitiveModule.ConfigurationBuffer[0] &= 0xfc; PrimitiveModule.ConfigurationBuffer[0] |= 0x01; ImageResource = "IMG_NOT"; } }
        public MoveBitBlockDDCc() : base()
		{
            MaxPacked = CONFIG_MAXPORTS;
            PrimitiveModule.ISC = 2;
            PrimitiveModule.ConfigurationBuffer = new Byte[11];
            Mask = 0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
            Help1="intro_move.htm";
            Help2="configuration_move.htm";
			Help3="";
		}

		public static MoveBitBlockDDCc CreateForLibrary()
		{
            MoveBitBlockDDCc gate = new MoveBitBlockDDCc();
			gate.Pins=new System.Collections.ArrayList();
			gate.Pins.Clear();
            gate.Pins.Add(new Pin("X", Pin.Types.Bit, false, 1, 0, Pin.PinType.Simple));
            gate.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.Simple));
			
			gate.BlockShape=Drawable.BlockShapes.DiamondShape;
			gate.Name="Move?";
			gate.ImageResource="IMG_MOVE";
			return gate;
		}

        public override void AnalyzePinAndFillCfgBuffer()
		{
            // Byte 0 is not cleared here, so bits set earlier, including output mode and Y
            // negation, are kept. Only the gate-type bit 0x01 is added.
            PrimitiveModule.ConfigurationBuffer[0] |= 0x01;

            Pin pina = GetPin("X");
            AddressA = pina.AbsoluteAddress;
            // A AND A equals A, which is why the same address and mask fill both input slots.
            AddressB = pina.AbsoluteAddress;
            MaskA = pina.Bit;
            MaskB = pina.Bit;

			Pin pin=GetPin("Y");
            AddressY = pin.AbsoluteAddress;
            MaskY = pin.Bit;
            if (pin.Shape == Pin.PinType.Negated)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
		}


    }
}
