/*
 * Configures a stand-alone PLC with one MLOUT8 board. It sets no analog address or ADC options,
 * keeps the RTC flag off and turns on backup-buffer and alarm-trace clearing. It also sets the
 * digital output timeout to zero with update checks off, matching PLC_IO44.
 */
using System;

namespace PLCSketch
{
    public class PLC_OUT8 : StandAlonePLC
    {
        public PLC_OUT8()
        {
            MLOUT8 M_BOARD = new MLOUT8(this);

            AddBoard(M_BOARD);

            M_BOARD.IsProgrammable = true;
            M_BOARD.RTCChipExists = false;
            M_BOARD.HiBankEEPROMMirror = 2;
            M_BOARD.MaskDiagnostic1 = 255;
            // 5 sets bits 0 and 2, where PLC_IN8 uses 3 and PLC_IO44 uses 7.
            M_BOARD.MaskDiagnostic2 = 5;
            M_BOARD.MaskDiagnostic3 = 251;
            M_BOARD.SaveBackupWorkBufferElement0 = true;
            M_BOARD.RunFromMasterCPU = false;
            M_BOARD.ClearBackupWorkbuffer = true;
            M_BOARD.StoreBoolBackupWorkBufferElement0 = false;
            M_BOARD.ClearAlarmsTrace = true;
            M_BOARD.DO_TimeoutActive = 0;
            M_BOARD.DO_CheckUpdates = false;

        }

        public override String GetCPUDescription()
        {
            return "CPU-OUT8";
        }
    }
}
