/*
 * Configures a stand-alone PLC with one MLIN8 board and no analog setup. No ADC address is set, no
 * ADC entries are touched and the RTC flag is off.
 */
using System;

namespace PLCSketch
{
    public class PLC_IN8 : StandAlonePLC
    {
        public PLC_IN8()
        {
            MLIN8 M_BOARD = new MLIN8(this);

            AddBoard(M_BOARD);

            M_BOARD.IsProgrammable = true;
            M_BOARD.RTCChipExists = false;
            M_BOARD.HiBankEEPROMMirror = 2;
            M_BOARD.MaskDiagnostic1 = 255;
            // This mask has bits 0 and 1 set; PLC_IO44 uses 7 and PLC_OUT8 uses 5 here.
            M_BOARD.MaskDiagnostic2 = 3;
            M_BOARD.MaskDiagnostic3 = 251;
            // This model and PLC_IO44 and PLC_OUT8 set this true, while the analog models set it
            // false.
            M_BOARD.SaveBackupWorkBufferElement0 = true;
            M_BOARD.RunFromMasterCPU = false;
            M_BOARD.ClearBackupWorkbuffer = true;
            M_BOARD.StoreBoolBackupWorkBufferElement0 = false;
            M_BOARD.ClearAlarmsTrace = true;
        }

        public override String GetCPUDescription()
        {
            return "CPU-IN8";
        }
    }
}
