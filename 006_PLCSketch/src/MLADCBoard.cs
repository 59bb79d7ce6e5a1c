/*
 * Adds analog-input specifics to MLBoard: fixed register addresses, a 33-byte configuration
 * buffer, and two ways to change it. EnableCorrect edits bit 3 of byte 0 in place and then
 * re-stamps the checksum through CalcChecksum. GetTuneBuffer works on a copy instead: it forces
 * that bit off, sets byte 3 to 1, and remembers the old byte 3 in m_olddata1.
 */
using LorleLor.Serialization;
using PLCSketch;
using LorleLor.Protocols;
using System;


namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLADCBoard : MLBoard
    {
        public uint TableAddress;
        public uint ADCAddress;
        public uint DiagnosticAddress;

        /// <summary>
        /// Holds byte 3 of the configuration as it was before the last GetTuneBuffer call; only
        /// that method writes it.
        /// </summary>
        public byte m_olddata1;

        public MLADCBoard()
        {
            this.CFGAddress = 0;
            this.ADCAddress = 48;
            this.TableAddress = 33;
            this.DiagnosticAddress = 304;
            // 33 bytes: indices 0 to 31 are covered by the checksum and index 32 holds it, which
            // both CalcChecksum and GetTuneBuffer depend on.
            this.ConfigurationBuffer = new byte[33];
            Internal = false;

        }

        public MLADCBoard(PLC plc)
            : base(plc)
        {
            this.CFGAddress = 0;
            this.ADCAddress = 48;
            this.TableAddress = 33;
            this.DiagnosticAddress = 304;
            this.ConfigurationBuffer = new byte[33];
            Internal = false;
        }

        /*
         * metodo chiamato per generare un buffer di configurazione che userò per impostare il campionamento
         */
        public byte[] GetTuneBuffer()
        {

            // Works on a copy, so ConfigurationBuffer keeps its settings; e.g. a stored byte 0 of
            // 46 becomes 38 only in the returned array.
            byte[] b = new byte[this.ConfigurationBuffer.Length];

            Array.Copy(this.ConfigurationBuffer, b, this.ConfigurationBuffer.Length);
            b[0] &= 0xf7; // disableCorrect = OFF

            this.m_olddata1 = b[3];
            b[3] = 1; // ZeroOnePage = 1 ;

            // Byte 3 and bit 3 of byte 0 both changed above, so the checksum over bytes 0 to 31
            // must be recomputed after both edits.
            b[32] = BitConverter.GetBytes(Modbus.Checksum(b, b.Length - 1))[0];

            return b;
        }

        /// <summary>
        /// Write-only: true ORs in 0x08 and false masks it out, e.g. 38 becomes 46 and back.
        /// </summary>
        public bool EnableCorrect
        {
            set
            {
                if (value) //se il valore è true scrivi il byte to ON altrimenti OFF
                {
                    this.ConfigurationBuffer[0] |= 0x08;
                }
                else
                {
                    this.ConfigurationBuffer[0] &= 0xf7;
                }
                CalcChecksum(); //poi ricalcolo il checksum
            }
        }

    }
}
