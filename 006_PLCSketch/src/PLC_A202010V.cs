/*
 * Configures a stand-alone PLC around one MLA2O2010V board. The constructor points the board's
 * analog area at the inherited AIBINAREA_ADDRESS and registers the board. It then sets both ADC
 * channels to one sample and fixes the board's diagnostic, backup and output settings.
 */
using System;

namespace PLCSketch
{
    public class PLC_A202010V : StandAlonePLC
    {
        public PLC_A202010V()
        {
            MLA2O2010V M_BOARD = new MLA2O2010V(this);
            M_BOARD.ADCAddress = (uint)AIBINAREA_ADDRESS;

            // The Boards.ADCs lines below run after AddBoard and index entries 0 and 1, so the
            // registered board must supply two ADC entries.
            AddBoard(M_BOARD);

            ((ADC)Boards.ADCs[0]).Samples = 1;
            ((ADC)Boards.ADCs[1]).Samples = 1;

            M_BOARD.MaskDiagnostic1 = 255;
            M_BOARD.MaskDiagnostic2 = 255;
            // 251 differs from the 255 used in the other two masks only by bit 2 (value 4).
            M_BOARD.MaskDiagnostic3 = 251;
            M_BOARD.IsProgrammable = true;
            M_BOARD.RTCChipExists = true;
            M_BOARD.HiBankEEPROMMirror = 2;
            M_BOARD.SaveBackupWorkBufferElement0 = false;
            M_BOARD.SaveBackuponRTC = true;
            M_BOARD.RunFromMasterCPU = false;
            M_BOARD.ClearBackupWorkbuffer = false;
            M_BOARD.StoreBoolBackupWorkBufferElement0 = false;
            M_BOARD.ClearAlarmsTrace = false;
            M_BOARD.DO_TimeoutActive = 0;
            M_BOARD.DO_CheckUpdates = false;
            M_BOARD.AO_TimeoutActive = 0;
            M_BOARD.AO_CheckUpdates = false;
        }

        public override String GetCPUDescription()
        {
            return "CPU-A2O2-010V";
        }
    }
}
