/*
 * Configures a stand-alone PLC around one MLIO22MIX010V board. The constructor sets the analog
 * area address, registers the board and sets both ADC channels to one sample. It leaves the sensor
 * IDs as the board sets them and applies the option set shared with the A2O2 models.
 */
using System;

namespace PLCSketch
{
    public class PLC_IO22MIX010V : StandAlonePLC
    {
        public PLC_IO22MIX010V()
        {
            MLIO22MIX010V M_BOARD = new MLIO22MIX010V(this);
            M_BOARD.ADCAddress = (uint)AIBINAREA_ADDRESS;

            // The Boards.ADCs lines below run after this call and index entries 0 and 1, so the
            // board must supply two ADC entries.
            AddBoard(M_BOARD);

            ((ADC)Boards.ADCs[0]).Samples = 1;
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
            return "CPU-IOMIX-010V";
        }
    }
}
