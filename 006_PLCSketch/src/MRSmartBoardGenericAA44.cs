/*
 * AA44 subtype of the remote programmable board. It assigns the same name, image and remark its
 * base already sets, so in this file only the type differs.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MRSmartBoardGenericAA44 : MRSmartBoardGeneric
    {
        //----------------------------------------------------------------------
        public MRSmartBoardGenericAA44()
        {
            Name = "MRP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile Ingressi Analogici e 4 Uscite Analogiche";
        }

        //----------------------------------------------------------------------
        public MRSmartBoardGenericAA44(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // These three values match what the MRSmartBoardGeneric constructor has just set.
            Name = "MRP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile 4 Ingressi Analogici e 4 Uscite Analogiche";

        }
        //----------------------------------------------------------------------
    }
}
