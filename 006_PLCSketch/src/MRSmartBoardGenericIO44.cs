/*
 * IO44 subtype of the remote programmable board. It keeps the base's remote flag and 100-byte
 * configuration buffer and replaces only name, image and remark.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MRSmartBoardGenericIO44 : MRSmartBoardGeneric
    {
        //----------------------------------------------------------------------
        public MRSmartBoardGenericIO44()
        {
            Name = "MRP-IO44";
            Image = "IMG_PLC_IO44_C";
            Remark = "Espansione Remota Programmabile 4 Ingressi Digitali e 4 Uscite Digitali";

        }

        //----------------------------------------------------------------------
        public MRSmartBoardGenericIO44(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // Unlike MLSmartBoardGenericIO44, this constructor sets neither RunPermanent nor any
            // status filter.
            Name = "MRP-IO44";
            Image = "IMG_PLC_IO44_C";
            Remark = "Espansione Remota Programmabile 4 Ingressi Digitali e 4 Uscite Digitali";
        }
    }
}
