/*
 * Builds a code block whose constructor sets fixed module values and a 68-byte configuration
 * buffer, while its pin analysis does nothing.
 */
using SelriVo.Runtime;
using CalvoRix.Lib;
using LorleLor.Serialization;
using System.Drawing.Design;
using System.Windows.Forms;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BitManagerBlockWce : CodeBlockWce
    {

        #region constants
        private const int CONFIG_BUFFER = 68;
        #endregion

        #region constructor

        //-------------------------------------------------------------------
            /// <summary>
            /// Constructor : description of the module
            /// </summary>
        public BitManagerBlockWce()
        {
            this.PrimitiveModule.ISC = 13;
            // A new byte array starts zeroed, so every configuration byte stays zero unless other
            // code writes it.
            this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 390;

            Help1 = "";
            Help2 = "";
            Help3 = "";
        }
        #endregion

        #region public methods
        /// <summary>
        /// The empty override changes neither pins nor the configuration buffer.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
        }
        #endregion
    }
}
