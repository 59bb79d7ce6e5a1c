/*
 * Configures a stand-alone PLC with one MLIO44 board. Like PLC_IN8, it sets no analog address or
 * ADC options, keeps the RTC flag off and turns on both backup-buffer clearing and alarm-trace
 * clearing. It also sets the digital output timeout to zero with update checks off.
 */
using System;

namespace PLCSketch
{
    public class PLC_IO44 : StandAlonePLC
    {
        public PLC_IO44()
        {
            MLIO44 M_BOARD = new MLIO44(this);

            AddBoard(M_BOARD);

            M_BOARD.SaveBackupWorkBufferElement0 = true;
            M_BOARD.IsProgrammable = true;
            M_BOARD.RTCChipExists = false;
            M_BOARD.HiBankEEPROMMirror = 2;
            M_BOARD.MaskDiagnostic1 = 255;
            // 7 sets bits 0 through 2, one bit more than the 3 used by PLC_IN8.
            M_BOARD.MaskDiagnostic2 = 7;
            M_BOARD.MaskDiagnostic3 = 251;
            M_BOARD.RunFromMasterCPU = false;
            M_BOARD.ClearBackupWorkbuffer = true;
            M_BOARD.StoreBoolBackupWorkBufferElement0 = false;
            M_BOARD.ClearAlarmsTrace = true;
            M_BOARD.DO_TimeoutActive = 0;
            M_BOARD.DO_CheckUpdates = false;

        }

        public override String GetCPUDescription()
        {
            return "CPU-IO44";
        }

    }
}
