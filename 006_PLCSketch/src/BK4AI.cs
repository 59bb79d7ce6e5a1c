/*
 * Defines a BeckhoffBoard subtype whose two constructors set an empty name and remark, an image
 * key and a bus current of 25, and add no channels. The four-input boards derive from it and build
 * their inputs after it runs.
 */
using LorleLor.Serialization;
using System.Drawing;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BK4AI : BeckhoffBoard
    {

        #region Constructor
        public BK4AI()
            : base()
        { 
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            BusCurrentmA = 25;
        }

        /// <summary>
        /// Constructor by System..
        /// </summary>
        /// <param name="plc"></param>
        public BK4AI(PLC plc)
            : base(plc)
        {

            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            // Only the PLC constructor clears Remote and Internal; the parameterless one leaves
            // them as the base sets them.
            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

        }

        #endregion Constructor
    }
}
