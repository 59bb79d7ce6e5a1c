/*
 * Defines an abstract base for placed items that holds only a serialized Location point, together
 * with grid-sizing constants and the BlockShapes enum. The constants tie pin length and block cell
 * size to one 18-unit quantum. The enum gives each shape a numeric code, and many alias names
 * share the codes of the box entries.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace RalroVio.Controls
{
    public abstract class Drawable
    {
        /// <summary>
        /// BLOCK_SIZE and PIN_LENGHT both copy this value, so a block 4 cells wide spans 4*18 = 72
        /// units. Because it is public const, its value is compiled into callers in other
        /// assemblies, and they keep the old number until they are rebuilt.
        /// </summary>
        public const int QUANTUM_SIZE = 18;
        /// <summary>
        /// Side of one block grid cell: pins stand one cell apart, so it is the same 18-unit quantum.
        /// </summary>
        public const int BLOCK_SIZE = QUANTUM_SIZE;

        /// <summary>
        /// This is static but not readonly or const, so any code in this assembly can reassign it
        /// at runtime. It starts at 144.
        /// </summary>
        internal static int ORDER_SIZE = 12*12;
        internal const int PIN_LENGHT = QUANTUM_SIZE;
        


        /// <summary>
        /// Point is a struct held in a public field, so callers can set Location.X in place, but
        /// reading Location into a variable yields a copy.
        /// </summary>
        [BinSerializable(1)]
        public Point Location;

        public Drawable()
        {
        }

        /// <summary>
        /// The codes are int and not contiguous: 0 to 35 for boxes, 100 to 104 for arrows, and 2000
        /// for Variable.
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

            // The blocks naming RECTANGLE or Rectangle stand their pins on 2x3 to 5x5 boxes (a compensator's
            // enable on row 3): Block sizes it by the rows and columns its pins take.
            RECTANGLE = 35, Rectangle = RECTANGLE,

            // The names the block library gives its boxes: each stands for the box whose rows and columns
            // its pins take (inputs in column 0, outputs in the last column).
            MOUTH_SQUARE=Box_1x3, CreateStructureBlock=Box_1x6, Populator=Box_1x6, SetPositionFunctionBlock=Box_1x6,
            /// <summary>
            /// Each alias has the same value as its box, so Populator == Box_1x6 is true. ToString
            /// on such a value may return any of the names that share it. A switch cannot list an
            /// alias and its box as separate cases.
            /// </summary>
            SHAPE_1x6=Box_1x6, ArrowSimple=Box_2x3, DoubleInputGate=Box_2x3, Hexagon=Box_2x3,
            Left=Box_2x3, PROMOTIONBLOCK=Box_2x3, RECT=Box_2x3, Shape1=Box_2x3, Shape_9=Box_2x3,
            SQUARE=Box_2x3, DIAMOND=Box_3x3, DiamondShape=Box_3x3, ELLIPSE=Box_3x3, Gate=Box_3x3, NoConnector=Box_3x3,
            RECTANGLE3T=Box_3x3, SHAPE_1x3=Box_3x3, Square=Box_3x3, OBLONG=Box_3x4, Plus=Box_3x4,
            TwoInFourOut=Box_3x4, Vertical_Bar=Box_3x4, TripleInputGate=Box_4x3, Arrow=Box_4x4, BLOCK_ONOFF=Box_4x4,
            BlockDoubleProfile=Box_4x4, CB_CENTERNEGEDGE=Box_4x4, COMPENSATOR=Box_4x4, DeltaLines2=Box_4x4,
            Hole=Box_4x4, Linear_on_top=Box_4x4, MOVECLOCKED_C=Box_4x4, POnOff=Box_4x4, RECTANGLE_1X2=Box_4x4,
            FreePosition=Box_4x4, Rectangular=Box_4x4, RECTANGULAR=Box_4x4, RHOMBO=Box_4x4, RightArrowShape=Box_4x4, ROUND=Box_4x4,
            Shape6=Box_4x4, SHAPE6=Box_4x4, SQUARE_BLOCK=Box_4x4, SquareWith3Pins=Box_4x4, BalloonLeft=Box_4x5,
            PENTAGONLEFTHIGHER=Box_4x5, SQUARE_TERM=Box_4x5, Times=Box_4x5, AI_B3=Box_4x7,
            ANALOG_SINGLE_BLOCK=Box_4x7, CLEAN=Box_4x7, Inserter2=Box_4x7, PID_BLOCK=Box_4x7, Pumps1Shape=Box_4x7,
            ROnOff=Box_4x7, ROnOffBlock=Box_4x7, ROUNDSQUARE=Box_4x7, Small=Box_4x7, QuadrupleInputGate=Box_5x3,
            ROUND4=Box_5x3, Counter=Box_5x5, RECTANGLEH=Box_5x5, RectangleWithHandle=Box_5x5,
            ROUNDED_RECTAGLE=Box_5x5, SlantedLeft=Box_5x5, SQUARE_SISM=Box_5x5, SquareWith4Pins=Box_5x5,
            RECTANGLE_ROUND=Box_5x7, ROUND7=Box_5x7, A4Screen=Box_6x3, QuintupleInputGate=Box_6x3, Screen=Box_6x3,
            DataLogger=Box_6x5, T=Box_6x5, Gate7=Box_7x3, Analog=Box_8x3, TimesTimes=Box_8x3, VigInputGate=Box_8x3,
            Block=Box_10x7, Multiplex=Box_10x7, NotFree6=Box_10x7, RECTANGLEVHALF=Box_10x7, Zero=Box_10x7,
            SHAPE_1x1=Box_11x5, Large=Box_11x7, Inserter1Shape=Box_13x7, Inserter3=Box_13x7,
            /// <summary>
            /// The si names reuse the arrow codes 100 to 103, and Arrow5_1xL has no alias.
            /// </summary>
            RoundedFunctionControl=Box_13x7, siBusCoil=Arrow1_1xL, siBusCoilInv=Arrow2_1xL, siVariable=Arrow3_1xL,
            siIO=Arrow4_1xL
        }
    }
}
