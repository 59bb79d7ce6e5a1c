/*
 * Builds a comparator with no difference output and encodes its wiring into a 25-byte
 * configuration buffer that mostly uses 2-byte addresses. The constructor allocates the buffer,
 * and CreateForLibrary adds six pins. AnalyzePinAndFillCfgBuffer writes a type code and an enable
 * flag into byte 8, then writes pin addresses and masks through write-only setters at fixed
 * offsets. FillPinsbyHMI hands operand A's settings to B and to the pins reached from it.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    /// <summary>
    /// Comparator variant with A, B, E and three bit results, but no A-B pin.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ComparerBlockSA : CodeBlock
    {
        private const int CONFIG_BUFFER = 25; //Length of the configuration buffer

        #region Properties

        /// <summary>
        /// Visibility of E. Unlike ComparerBlock, a hidden E gets no dummy address, and only a
        /// shown E is written into the buffer.
        /// </summary>
        public bool Enable
        {
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }


        /// <summary>
        /// Sets A and B to one type; the type code in byte 8 is read from A.
        /// </summary>
        public Pin.Types Type
        {
            get { return GetPin("A").Type; }
            set
            {
                GetPin("A").Type = value;
                GetPin("B").Type = value;
            }
        }

        #endregion

        #region Address

        /// <summary>
        /// Address of the operator "A"
        /// </summary>
        public int AddressA
        {
            // Keeps only the two low bytes. On a little-endian machine 0x1234 stores 34 12 at
            // offsets 12 and 13, and any value above 0xFFFF loses its upper bytes.
            set
            {
                byte[] tmp;
                int start = 12;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
            }
        }


        /// <summary>
        /// Address of the operator "B"
        /// </summary>
        public int AddressB
        {
            set
            {
                byte[] tmp;
                int start = 14;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        /// <summary>
        /// Address of the result "A>B"
        /// </summary>
        public int AddressGreater
        {
            set
            {
                byte[] tmp;
                int start = 16;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
            }
        }

        /// <summary>
        /// Bit number to one-bit mask at byte 18: for example, bit 5 stores 0x20.
        /// </summary>
        public byte MaskGreater
        {
            set { PrimitiveModule.ConfigurationBuffer[18] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the result "A<B"
        /// </summary>
        public int AddressLess
        {
            set
            {
                byte[] tmp;
                int start = 19;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
            }
        }

        public byte MaskLess
        {
            set { PrimitiveModule.ConfigurationBuffer[21] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the result "A==B"
        /// </summary>
        public int AddressEqual
        {
            set
            {
                byte[] tmp;
                int start = 22;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
            }
        }

        public byte MaskEqual
        {
            set { PrimitiveModule.ConfigurationBuffer[24] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the Enable Pin
        /// </summary>
        public int AddressE
        {
            set
            {
                byte[] tmp;
                int start = 9; // 4 byte ISC + 3 byte (Block-Type/Max-Value/ASync) + 2(length of echo)
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
            }
        }

        /// <summary>
        /// Enable mask at byte 11, after the 2-byte enable address at 9 and 10.
        /// </summary>
        public byte MaskE
        {
            set { PrimitiveModule.ConfigurationBuffer[11] = (byte) (1 << value); }
        }

        #endregion

        /// <summary>
        /// All setters index into the buffer allocated here; its indices run from 0 to 24, the last
        /// one being MaskEqual.
        /// </summary>
        public ComparerBlockSA()
        {
            PrimitiveModule.ISC = 1;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 250;
            Help1 = "intro_comparer.htm";
            Help2 = "configuration_comparer.htm";
            Help3 = "";
        }


        /// <summary>
        /// Create for library ComparerBlockSA
        /// </summary>
        /// <returns>ComparerBlockSA</returns>
        public static ComparerBlockSA CreateForLibrary()
        {
            var ret = new ComparerBlockSA();
            // Pin list is replaced with a fresh one, then the same pins as ComparerBlock's library
            // block are added, minus A-B.
            ret.Pins = new ArrayList();
            ret.Pins.Clear();
            ret.Pins.Add(new Pin("A", Pin.Types.Integer, false, 0, 0));
            ret.Pins.Add(new Pin("B", Pin.Types.Integer, false, 2, 0));
            ret.Pins.Add(new Pin("E", Pin.Types.Bit, false, 4, 0));
            ret.Pins.Add(new Pin("A=B", Pin.Types.Bit, true, 0, 4));
            ret.Pins.Add(new Pin("A>B", Pin.Types.Bit, true, 1, 4));
            ret.Pins.Add(new Pin("A<B", Pin.Types.Bit, true, 2, 4));
            ret.BlockShape = Drawable.BlockShapes.SlantedLeft;
            ret.Name = "Comparator?";
            ret.ImageResource = "IMG_CMP";
            ret.Identifier = 101;
            // Result bits may be left unconnected.
            ret.GetPin("A<B").HaveToConnect = false;
            ret.GetPin("A>B").HaveToConnect = false;
            ret.GetPin("A=B").HaveToConnect = false;
            return ret;
        }

        /// <summary>
        /// Analyze pins
        /// Fill the configuration buffer
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Reset byte 8 so the OR-ed type code and enable flag start clean on every call.
            PrimitiveModule.ConfigurationBuffer[8] = 0;
            var pin = GetPin("A");
            // Any other type, such as UInt or Byte, leaves the code at 0, the same as Dint.
            switch (pin.Type)
            {
                case Pin.Types.Integer:
                    PrimitiveModule.ConfigurationBuffer[8] |= 1;
                    break;
                case Pin.Types.UDint:
                    PrimitiveModule.ConfigurationBuffer[8] |= 3;
                    break;
                case Pin.Types.Dint:
                    PrimitiveModule.ConfigurationBuffer[8] |= 0;
                    break;
                case Pin.Types.Real:
                    PrimitiveModule.ConfigurationBuffer[8] |= 2;
                    break;
            }

            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;

            pin = GetPin("E");
            // Here bit 0x04 marks a present enable, the opposite sense from ComparerBlock's A-B
            // flag. Integer with a visible E gives byte 8 = 0x05; with E hidden it gives 0x01, and
            // bytes 9 to 11 are not written by this call.
            if (!pin.Hide)
            {
                PrimitiveModule.ConfigurationBuffer[8] |= 0x04;
                AddressE = pin.AbsoluteAddress;
                MaskE = pin.Bit;
            }

            //Address of the result
            pin = GetPin("A<B");
            // Results are written unconditionally, from each pin's current address and bit.
            AddressLess = pin.AbsoluteAddress;
            MaskLess = pin.Bit;

            pin = GetPin("A>B");
            AddressGreater = pin.AbsoluteAddress;
            MaskGreater = pin.Bit;

            pin = GetPin("A=B");
            AddressEqual = pin.AbsoluteAddress;
            MaskEqual = pin.Bit;
        }

        /// <summary>
        /// Update all the pins of the block
        /// </summary>
        public override void FillPinsbyHMI()
        {
            // A is passed as the origin for B and for every pin enumerated from B. Pins owned by
            // another block make that block refresh its own pins.
            Pin origin = GetPin("A");
            var destination = GetPin("B");
            FillPinByPin(destination, origin);
            foreach (Pin pin in destination)
            {
                FillPinByPin(pin, origin);
                if (pin.Parent != this)
                    pin.Parent.FillPinsbyHMI();
            }
        }
    }
}
