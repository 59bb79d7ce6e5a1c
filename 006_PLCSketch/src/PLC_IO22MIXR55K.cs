/*
 * Configures a stand-alone PLC around one MLIO22MIXR55K board. Both analog channels get sensor ID
 * 306, not the 27 that PLC_A202R55K uses, and one sample each. The constructor then applies the
 * diagnostic, backup and output options shared with the other analog models.
 */
using System;

namespace PLCSketch
{
    public class PLC_IO22MIXR55K : StandAlonePLC
    {
        public PLC_IO22MIXR55K()
        {
            MLIO22MIXR55K M_BOARD = new MLIO22MIXR55K(this);
            M_BOARD.ADCAddress = (uint)AIBINAREA_ADDRESS;
            // The next lines read Boards.ADCs[0] and [1] and cast each to ADC, so they rely on
            // this call having registered a board with two ADC entries.
            AddBoard(M_BOARD);

            ((ADC)Boards.ADCs[0]).SensorID = 306;
            ((ADC)Boards.ADCs[0]).Samples = 1;
            ((ADC)Boards.ADCs[1]).SensorID = 306;
            ((ADC)Boards.ADCs[1]).Samples = 1;

            M_BOARD.MaskDiagnostic1 = 255;
            M_BOARD.MaskDiagnostic2 = 255;
            // 251 differs from the 255 in the other masks only by bit 2 (value 4).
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
            return "CPU-IOMIX-R55K";
        }
    }
}
