/*
 * A code block whose constructor fixes its module settings and allocates a 44-byte configuration
 * buffer.
 */
using System.Windows.Forms;
using PLCSketch.Properties;
using LorleLor.Serialization;



namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BitManagerBlock : CodeBlock
    {
        #region định nghĩa hằng số
        private const int CONFIG_BUFFER = 44;
        #endregion

        #region khởi tạo/hủy

        public BitManagerBlock()
        {
            this.PrimitiveModule.ISC = 23;
            this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            // Timing and help fields start cleared, except TimeToRun.
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 390;
            Help1 = "";
            Help2 = "";
            Help3 = "";
        }

        #endregion

        /// <summary>
        /// Empty override, so the buffer keeps its freshly allocated contents.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
        }

  }
}
