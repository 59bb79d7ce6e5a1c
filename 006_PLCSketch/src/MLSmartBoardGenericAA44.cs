/*
 * Programmable AA44 expansion built on the generic board. It sets name, image and remark, and the
 * wired constructor also makes the board run permanently and sets the AA44 status filters.
 */
using System;

using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardGenericAA44 : MLSmartBoardGeneric
    {
        //----------------------------------------------------------------------
        public MLSmartBoardGenericAA44()
        {
            Name = "MLP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile Ingressi Analogici e 4 Uscite Analogiche";
        }

        //----------------------------------------------------------------------
        public MLSmartBoardGenericAA44(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "MLP-AA44";
            Image = "IMG_PLC_AA44";
            Remark = "Espansione Programmabile 4 Ingressi Analogici e 4 Uscite Analogiche";
            RunPermanent = true;

            // Same filter values as MLSmartBoardAA44: 160 for the general filter and 387 for the
            // data-buffer filter.
            FsI2C_Filter = 0;
			AllFsGeneralFilter = Convert.ToByte("10100000", 2);
            AllFsDataBufOK_Filter = Convert.ToUInt16("000000110000011", 2);
            // Runs MLSmartBoardGeneric's override again, which only sets IsGeneric and
            // ActivateScheduler to true once more.
            FillBuffersSpecialized();
        }
    }
}
