/*
 * Declares DA1000_Internal, a SmartBoard with four digital inputs and four digital outputs. Both
 * constructors set the same name, remark, image, flags and message settings. Only the one taking a
 * PLC passes it to the base with false and adds the points, inputs first.
 */
using RalroVio.Controls;


using PLCSketch.UI;
using LorleLor.Serialization;

namespace PLCSketch
{
    #region Board classes
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class DA1000_Internal : SmartBoard
    {
        public DA1000_Internal()
        {
            Name = "DA1000_Internal";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO44";
            // The slot mask is set in both constructors.
            SlotMask = 0x40;
            ReadMessage = true;
            WriteMessage = true;

        }
        public DA1000_Internal(PLC plc)
            : base(plc, false)
        {
            Name = "DA1000_Internal";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            ReadMessage = true;
            WriteMessage = true;
            Image = "IMG_PLC_IO44";
            SlotMask = 0x40;

            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }
    }
    #endregion
}
