/*
 * Remote version of the programmable board. Both constructors size a 100-byte configuration
 * buffer, set the two string fields to empty and mark the board remote, with AA44 name, image and
 * remark.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MRSmartBoardGeneric : MLSmartBoardGeneric
    {
		/// <summary>
		/// Res1 and Res2 are not assigned in this class and keep the int default of 0. Ress1 and
		/// Ress2 start as empty strings.
		/// </summary>
		[BinSerializable(6100)]
		public int Res1;
		[BinSerializable(6101)]
		public int Res2;
		[BinSerializable(6103)]
		public string Ress1;
		[BinSerializable(6104)]
		public string Ress2;

        //----------------------------------------------------------------------
        public MRSmartBoardGeneric()
        {
            // 16 × 6 + 4 = 100 bytes.
            ConfigurationBuffer = new byte[16 * 6 + 4];
            Ress1 = "";
            Ress2 = "";
            Remote = true;
            Name = "MRP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile Ingressi Analogici e 4 Uscite Analogiche";
        }

        //----------------------------------------------------------------------
        public MRSmartBoardGeneric(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            ConfigurationBuffer = new byte[16 * 6 + 4];
            Ress1 = "";
            Ress2 = "";
            // Runs after MLSmartBoardGeneric's constructor, so it replaces the Remote = false set
            // there.
            Remote = true;
            Name = "MRP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile 4 Ingressi Analogici e 4 Uscite Analogiche";

        }
        //----------------------------------------------------------------------
    }
}
