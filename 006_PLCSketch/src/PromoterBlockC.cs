/*
 * Shared base for one-input, one-output blocks with a 5-byte configuration buffer. Byte 0 holds an
 * opcode, and bytes 1-2 and 3-4 hold the 16-bit addresses of X and Y. Setting Type writes the
 * opcode, retypes both pins and sets TimeToRun; AnalyzePinAndFillCfgBuffer fills in the addresses
 * later. For move, invert and change blocks, FillPinsbyHMI hands pin settings from X to Y and on
 * through linked blocks.
 */
using System;
using PLCSketch;

using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor;
using LorleLor.Serialization;
using SelriVo.Runtime;
using PLCSketch.Properties;
using SelriVo.Designer;




namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    [FileVersion("CFG_V01")]
    public class PromoterBlockC : CodeBlockc                                  // Clase base para todos los bloques de promoción/borrado y bit a bit, etc.
    {
        /// <summary>
        /// True while FillPinsbyHMI runs on this block, so a linked loop does not enter it again.
        /// </summary>
        private bool fillingPins;

        /// <summary>
        /// Only the low byte reaches the buffer; bits 0x100 to 0x400 separate signed and unsigned
        /// variants that share it, so MOVE_16_16, MOVE_16u_16u, MOVE_16s_16s, MOVE_16s_16u and
        /// MOVE_16u_16s all write 0x20.
        /// </summary>
        public enum Types : uint
        {                                               
            MOVE_8_8 = 0x00,
            MOVE_8u_8u = 0x100,
            MOVE_8s_8s = 0x200,

            MOVE_16_16 = 0x20,
            MOVE_16u_16u = 0x120,
            MOVE_16s_16s = 0x220,

            PROMOTE_8u_16u = 0x22,
            PROMOTE_8s_16s = 0x30,
            PROMOTE_16_8 = 0x41,          // Reservado
            PROMOTE_16u_8u = 0x141,       // se necesita el word swap...
            PROMOTE_16s_8s = 0x241,

            INVERT_8_8 = 0x01,
            INVERT_8u_8u = 0x101,
            INVERT_8s_8s = 0x201,

            INVERT_16_16 = 0x21,
            INVERT_16u_16u = 0x121,
            INVERT_16s_16s = 0x221,

            CHANGE_8s_8s = 0x10,
            CHANGE_16s_16s = 0x31,
            ABS_8s_8s = 0x11,
            ABS_16s_16s = 0x32,

            MOVE_8s_8u = 0x300,
            MOVE_8u_8s = 0x400,

            MOVE_16s_16u = 0x320,
            MOVE_16u_16s = 0x420,
        }





        const int CONFIG_BUFFER = 5;
        /// <summary>
        /// The constructor does not set this, so a new block holds 0 (MOVE_8_8) until Type is
        /// assigned.
        /// </summary>
        [BinSerializable(300)]
        public Types ExtendedType;




        /// <summary>
        /// X and Y must already exist: every listed case calls GetPin on both.
        /// </summary>
        public Types Type
        {
            get { return ExtendedType; }
            set
            {
                ExtendedType = value;
                // The opcode is stored before the switch, so MOVE_8_8, MOVE_16_16, INVERT_8_8,
                // INVERT_16_16 and PROMOTE_16_8 still update ExtendedType and byte 0, then return
                // at default with pin types and TimeToRun unchanged.
                PrimitiveModule.ConfigurationBuffer[0] = (byte)(((uint)ExtendedType) & 0xFF);

                Pin.Types TypesDestiny;
                Pin.Types TypesSource;

                switch (ExtendedType)
                {
                    case Types.PROMOTE_8s_16s: TypesDestiny = Pin.Types.INT; TypesSource = Pin.Types.SINT; break;
                    case Types.PROMOTE_8u_16u: TypesDestiny = Pin.Types.INTU; TypesSource = Pin.Types.BYTE; break;
                    case Types.PROMOTE_16u_8u: TypesDestiny = Pin.Types.BYTE; TypesSource = Pin.Types.INTU; break;
                    case Types.PROMOTE_16s_8s: TypesDestiny = Pin.Types.SINT; TypesSource = Pin.Types.INT; break;

                    case Types.MOVE_8s_8s:
                    case Types.INVERT_8s_8s:
                    case Types.CHANGE_8s_8s:
                    case Types.ABS_8s_8s:
                        TypesDestiny = TypesSource = Pin.Types.SINT;
                        break;
                    case Types.MOVE_8u_8u: case Types.INVERT_8u_8u: TypesDestiny = TypesSource = Pin.Types.BYTE; break;
                    case Types.MOVE_16s_16s:
                    case Types.INVERT_16s_16s:
                    case Types.CHANGE_16s_16s:
                    case Types.ABS_16s_16s: TypesDestiny = TypesSource = Pin.Types.INT; break;
                    case Types.MOVE_16u_16u: case Types.INVERT_16u_16u: TypesDestiny = TypesSource = Pin.Types.INTU; break;

                    case Types.MOVE_8u_8s: TypesDestiny = Pin.Types.SINT; TypesSource = Pin.Types.BYTE; break;
                    case Types.MOVE_16u_16s: TypesDestiny = Pin.Types.INT; TypesSource = Pin.Types.INTU; break;
                    case Types.MOVE_8s_8u: TypesDestiny = Pin.Types.BYTE; TypesSource = Pin.Types.SINT; break;
                    case Types.MOVE_16s_16u: TypesDestiny = Pin.Types.INTU; TypesSource = Pin.Types.INT; break;

                    default: return;
                }


                GetPin("X").Type = TypesSource;
                GetPin("Y").Type = TypesDestiny;

                // PROMOTE_16s_8s has no entry here and keeps its earlier TimeToRun.
                switch (ExtendedType)
                {

                    case Types.MOVE_8u_8s: TimeToRun = 52; break;
                    case Types.MOVE_16u_16s: TimeToRun = 64; break;
                    case Types.MOVE_8s_8u: TimeToRun = 52; break;
                    case Types.MOVE_16s_16u: TimeToRun = 64; break;
                    case Types.MOVE_8u_8u: TimeToRun = 52; break;
                    case Types.MOVE_8s_8s: TimeToRun = 52; break;
                    case Types.MOVE_16u_16u: TimeToRun = 64; break;
                    case Types.MOVE_16s_16s: TimeToRun = 64; break;
                    case Types.PROMOTE_8u_16u: TimeToRun = 62; break;
                    case Types.PROMOTE_8s_16s: TimeToRun = 73; break;
                    case Types.PROMOTE_16u_8u: TimeToRun = 102; break;
                    case Types.INVERT_8u_8u: TimeToRun = 89; break;
                    case Types.INVERT_8s_8s: TimeToRun = 89; break;
                    case Types.INVERT_16u_16u: TimeToRun = 107; break;
                    case Types.INVERT_16s_16s: TimeToRun = 107; break;
                    case Types.CHANGE_8s_8s: TimeToRun = 89; break;
                    case Types.CHANGE_16s_16s: TimeToRun = 107; break;
                    case Types.ABS_8s_8s: TimeToRun = 83; break;
                    case Types.ABS_16s_16s: TimeToRun = 101; break;
                }

            }
        }


        /// <summary>
        /// The ushort cast makes GetBytes return exactly two bytes; on a little-endian host address
        /// 0x1234 is stored as 0x34, 0x12. AddressY does the same at bytes 3-4.
        /// </summary>
        public int AddressX
        {
            set
            {
                int I = 1;
                byte[] b;
                b = BitConverter.GetBytes(((ushort)value));
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }

        public int AddressY
        {
            set
            {
                int I = 3;
                byte[] b;
                b = BitConverter.GetBytes(((ushort)value));
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }


        public PromoterBlockC()                              // new
        {
            PrimitiveModule.ISC = 10;
            // Allocated before anything else touches the buffer, since the Type and address
            // setters index straight into it.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            // Por ahora no hay variable de máscara...
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
        }



        /// <summary>
        /// Runs once pins have addresses and leaves byte 0 as Type set it.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            AddressX = GetPin("X").AbsoluteAddress;
            AddressY = GetPin("Y").AbsoluteAddress;
        }



        public override void FillPinsbyHMI()
        {
            // When a chain of linked blocks leads back here, the inner call returns at once; the
            // finally block clears the flag even if a fill throws.
            if (fillingPins)
                return;
            fillingPins = true;
            try
            {
            // PromoBlockC and ABSBlockC fail this test, so their pins are not handed on.
            if (((this is InvertBlockC || this is ChangeBlockC) || this is MoveBlockC))
            {
                Pin pinZ = GetPin("X");       // Para otros es la Z
                Pin pinO = GetPin("Y");       // Para otros es la X

                // FillPinByPin is called for Y with X, then for each pin that enumerating Y
                // yields; a pin owned by another block makes that block run its own FillPinsbyHMI,
                // which can carry the chain further.
                SketchBlock.FillPinByPin(pinO, pinZ);
                foreach (Pin pin in pinO)
                {
                    SketchBlock.FillPinByPin(pin, pinZ);
                    if (pin.Parent != this)
                        pin.Parent.FillPinsbyHMI();
                }
            }
            }
            finally
            {
                fillingPins = false;
            }
        }
    }
}
