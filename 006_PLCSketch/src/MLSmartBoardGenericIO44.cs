/*
 * Programmable IO44 expansion built on the generic board. It sets name, image and remark, and the
 * wired constructor also makes the board run permanently and sets its own status filters.
 */
using System;

using LorleLor.Serialization;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLSmartBoardGenericIO44 : MLSmartBoardGeneric
    {
        //----------------------------------------------------------------------
        public MLSmartBoardGenericIO44()
        {
            Name = "MLP-IO44";
            Image = "IMG_PLC_IO44_C";
            Remark = "Espansione Programmabile 4 Ingressi Digitali e 4 Uscite Digitali";
        }

        //----------------------------------------------------------------------
        public MLSmartBoardGenericIO44(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "MLP-IO44";
            Image = "IMG_PLC_IO44_C";
            Remark = "Espansione Programmabile 4 Ingressi Digitali e 4 Uscite Digitali";
            RunPermanent = true;

            FsI2C_Filter = 0;
            // 00010000 is 16 (bit 4), and 000000001001011 is 75 (bits 0, 1, 3 and 6).
            AllFsGeneralFilter = Convert.ToByte("00010000", 2);
            AllFsDataBufOK_Filter = Convert.ToUInt16("000000001001011", 2);
            // The override called here only sets two flags, so this repeat of the base
            // constructor's call changes nothing further.
            FillBuffersSpecialized();
        }
    }
}
