using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Base of the stand-alone controllers (PLC_*): one CPU board that carries its own I/O. Its
    /// core configuration (code, code selector) sits in the board EEPROM block the compiler
    /// writes at 0x4400 (Compiler.FillConfigurationBufferSA); the constants go to the CV area.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class StandAlonePLC : PLC
    {
        /// <summary>Address of the core block in the CPU board EEPROM.</summary>
        public int COREEEPROMBUFFER_ADDRESS = 0x4400;

        /// <summary>Offset of the bus code in the core block (BoardBase.SWCode).</summary>
        public int COREEEPROMBUFFER_CODEOFFSET = 1;

        /// <summary>Length of the core block, its CRC16 included.</summary>
        public int COREEEPROMBUFFER_LEN
        {
            get { return (Boards.boardslist[0] as BoardBase).CoreBufferLen; }
        }

        /// <summary>
        /// PLC() leaves the stand-alone models to build their contents (as DDCCompact and DDCWce do):
        /// eight events (the StandAlone library's EV1_8 block; the last one is EV.7.7) and a
        /// scheduler program list of 14 entries and its CRC (Compiler.FillScheduler).
        /// </summary>
        public StandAlonePLC()
        {
            MaxAlarms = 8;
            InitPLC();
            SchedulerProgramList = new byte[16];
        }

        /// <summary>Address of the constant area, as the linker file sets it.</summary>
        public new int CVAREA_ADDRESS
        {
            get { return CVArea.Address; }
        }

        /// <summary>
        /// The core block of the CPU board, with the PLC code in it; the caller sets the CRC.
        /// </summary>
        public byte[] GetCoreBuffer()
        {
            BoardBase brd = Boards.boardslist[0] as BoardBase;
            brd.SWCode = Code;
            byte[] buffer = new byte[brd.CoreBufferLen];
            Array.Copy(brd.CoreBuffer, buffer, brd.CoreBufferLen);
            return buffer;
        }

        /// <summary>
        /// The CPU board; its analog inputs take the first ADC settings, typed as the board's
        /// channels (as DDCCompact.AddBoard does).
        /// </summary>
        protected bool AddBoard(Board newBoard)
        {
            Boards.Add(newBoard);
            for (int i = 0; i < newBoard.ADCs.Count; i++)
            {
                ((ADCSetting)Settings.ADCsSettings[i]).Type = ((ADC)newBoard.ADCs[i]).CompatibleHardwareType;
                ((ADCSetting)Settings.ADCsSettings[i]).SetDefault();
            }
            return true;
        }

        internal override string GetCompatibleSource()
        {
            return "standalone";
        }
    }
}
