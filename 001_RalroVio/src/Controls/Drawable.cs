using System.Drawing;
using LorleLor.Serialization;

namespace RalroVio.Controls
{
    public abstract class Drawable
    {
        public const int QUANTUM_SIZE = 18;
        /// <summary>
        /// Side of one block grid cell: pins stand one cell apart, so it is the same 18-unit quantum.
        /// </summary>
        public const int BLOCK_SIZE = QUANTUM_SIZE;

        /// <summary>
        /// Not const, so the value can be changed at run time; 12*12 gives 144.
        /// </summary>
        internal static int ORDER_SIZE = 12*12;
        /// <summary>
        /// Pins are one grid quantum long, so a pin's end always lands on the 18-unit grid.
        /// </summary>
        internal const int PIN_LENGHT = QUANTUM_SIZE;
        


        /// <summary>
        /// The serialization tag 1 identifies this field in saved data; changing it breaks reading
        /// existing files.
        /// </summary>
        [BinSerializable(1)]
        public Point Location;

        public Drawable()
        {
        }

        /// <summary>
        /// Numeric values are likely persisted, so existing members must keep their numbers; arrows
        /// start at 100.
        /// </summary>
        public enum BlockShapes
        {
            Box_2x2 = 0,
            Box_3x3 = 1,
            Box_5x5 = 2,
            Box_7x7 = 3,
            Box_8x5 = 4,
            Box_10x10 = 5,
            Box_4x4 = 6,
            Box_4x5 = 7,
            Box_1x3 = 8,
            Box_2x3 = 9,
            Box_4x3 = 10,
            Box_8x3 = 11,
            Box_1x6 = 12,
            Box_6x5 = 13,
            Box_3x5 = 14,
            Box_3x6 = 15,
            Box_3x7 = 16,
            Box_5x8 = 17,
            Box_4x7 = 18,
            Box_11x5 = 19,
            Box_12x6 = 20,
            Box_12x7 = 21,
            Box_10x9 = 22,
            Box_13x7 = 23,
            Box_11x7 = 24,
            Box_5x3 = 25,
            Box_3x4 = 26,
            Box_10x7 = 27,
            Box_5x7 = 28,
            Box_7x13 = 29,
            Box_6x3 = 30,
            Box_7x3 = 31,
            Box_9x3 = 32,

            Box_Form1_1x5 = 33,
            Box_Form2_1x6 = 34,

            Arrow1_1xL = 100,
            Arrow2_1xL = 101,
            Arrow3_1xL = 102,
            Arrow4_1xL= 103,
            Arrow5_1xL = 104,


            Variable = 2000,
        }
    }
}
