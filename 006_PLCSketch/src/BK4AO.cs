/*
 * Defines a four-output analog board on BeckhoffBoard with no pre-calculation set. Only the PLC
 * constructor adds channels: four DACs, after it sets the identity fields, image key and bus
 * current 25 and clears Remote and Internal.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BK4AO : BeckhoffBoard
    {
        #region Constructor
        /// <summary>
        /// A board built this way has no DACs.
        /// </summary>
        public BK4AO()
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
        public BK4AO(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        #endregion Constructor
    }
}
