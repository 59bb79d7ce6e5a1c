/*
 * Declares Beckhoff-style board types that differ only in the I/O points they create: BK4DI and
 * BK8DI add digital inputs, BK4DO and BK8DO add digital outputs, and BK8AI adds none. Each type
 * has two constructors. The parameterless one sets a blank name and remark, the shared image key
 * and a 25 mA bus current, and adds no points. The one taking a PLC passes it to BeckhoffBoard,
 * also clears Remote and Internal, and then adds the points.
 */
using RalroVio.Controls;


using PLCSketch.UI;
using LorleLor.Serialization;

namespace PLCSketch
{
    #region Board classes
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class BK4DI : BeckhoffBoard
    {
        /// <summary>
        /// Sets only the display defaults and the bus current. Remote and Internal keep whatever
        /// BeckhoffBoard gives them, and the board starts with no points.
        /// </summary>
        public BK4DI()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            BusCurrentmA = 25;
        }
        public BK4DI(PLC plc)
            :base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;

            // Each AddDI call adds one digital input, so four calls give this board its four
            // inputs. Changing the number of calls changes the board's point list.
            AddDI();
            AddDI();
            AddDI();
            AddDI();
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class BK8DI : BeckhoffBoard
    {
        public BK8DI()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            BusCurrentmA = 25;
        }
        public BK8DI(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;

            // Eight AddDI calls, one for each input of the eight-input board.
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class BK4DO : BeckhoffBoard
    {
        public BK4DO()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            BusCurrentmA = 25;
        }
        public BK4DO(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;

            // Four AddDO calls, one for each digital output point.
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class BK8DO : BeckhoffBoard
    {
        public BK8DO()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            BusCurrentmA = 25;
        }
        public BK8DO(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;

            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }
    }

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class BK8AI : BeckhoffBoard
    {
        public BK8AI()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            BusCurrentmA = 25;
        }
        public BK8AI(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;
        }
    }
    
    #endregion
}
