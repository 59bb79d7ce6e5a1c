/*
 * Copies one bit using the gate block's 19-byte layout. X feeds both gate inputs under a fixed AND
 * code, and X AND X equals X, so Y takes X's value. The 0x10 flag of byte 8 is added when Y has
 * the LowBitHigh shape.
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
    public class MoveBitBlockStandAlone : LogicGateBlockStandAlone
    {

        /// <summary>
        /// base() already allocated a 19-byte buffer, and it is replaced here with a fresh zeroed
        /// one of the same size. TimeToRun stays at the base's 100.
        /// </summary>
        public MoveBitBlockStandAlone()
            : base()
        {
            MaxPacked = CONFIG_MAXPORTS;
            PrimitiveModule.ISC = 2;
            PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            Help1 = "intro_move.htm";
            Help2 = "configuration_move.htm";
            Help3 = "";

        }

        #region methods

        /// <summary>
        /// Only X and Y pins are added. GateType is not assigned, so the image stays IMG_MOVE.
        /// </summary>
        public static MoveBitBlockStandAlone CreateForLibrary()
        {
            MoveBitBlockStandAlone myBlock = new MoveBitBlockStandAlone();

            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("X", Pin.Types.Bit, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.LowBit));
            myBlock.BlockShape = Drawable.BlockShapes.NoConnector;
            myBlock.Name = "Move?";
            myBlock.ImageResource = "IMG_MOVE";
            return myBlock;
        }

        /// <summary>
        /// The same address and mask go to A and B. On a fresh buffer byte 8 is 0, so the OR below
        /// yields 0x01, the AND code, or 0x11 once a LowBitHigh Y adds the flag.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Set specific Logic Gate
            PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x01);
            Pin pin = GetPin("X");

            AddressA = pin.AbsoluteAddress;
            AddressB = pin.AbsoluteAddress;
            MaskA = pin.Bit;
            MaskB = pin.Bit;

            pin = GetPin("Y");
            AddressY = pin.AbsoluteAddress;
            MaskY = pin.Bit;

            if (pin.Shape == Pin.PinType.LowBitHigh)
                PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x10);

            //Needed for Move Block not to calculated "and last bit"  as I used the
            //same Cfg buffer for not,and, xor -->Needed only on this block!
            PrimitiveModule.ConfigurationBuffer[18] = 0; 
        }

        #endregion

        #region Properties

        /// <summary>
        /// The getter reports AND whatever byte 8 holds. The setter ignores its value, writes the
        /// AND code and selects IMG_NOT.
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
