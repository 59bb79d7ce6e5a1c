/*
 * Edits a PWM block's settings: the type of input pin X (Bool or Int32), a period picked from
 * fixed presets in cmbT, and a resolution divisor picked in cmbResolution. Changing the period
 * rebuilds the divisor list by testing candidates with PWMBlockSA.CalcCycle and CalcDivisor. The
 * constructor calls that rebuild once with a null sender, so the block's stored divisor is
 * restored instead of the last entry. The OK handler writes the type, divisor and period back to
 * the block and derives its cycle counts.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public partial class UIPWMSA : UICodeBlockBase
    {
        /// <summary>
        /// Set only by the two-argument constructor; every handler reads the block through it.
        /// </summary>
        private PWMBlockSA m_block;
        public UIPWMSA()
        {
            InitializeComponent();
        }
        public UIPWMSA(PWMBlockSA block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;
            InitializeComponent();

            Pin p0 = m_block.GetPin("X");
            cmbXType.AddItem(Pin.Types.Bool, Pin.TypeStrings[(int)Pin.Types.Bool]);
            cmbXType.AddItem(Pin.Types.Int32, Pin.TypeStrings[(int)Pin.Types.Int32]);
            cmbXType.SelectedItem = p0.Type;
            // The type can be changed only while X has no connection.
            cmbXType.Enabled = !p0.Connected;

            cmbT.AddItem(0.1, "100 ms");
            cmbT.AddItem(0.5, "500 ms");
            cmbT.AddItem(1.0, "1 s");
            cmbT.AddItem(2.0, "2 s");
            cmbT.AddItem(4.0, "4 s");
            cmbT.AddItem(5.0, "5 s");
            cmbT.AddItem(10.0, "10 s");
            cmbT.AddItem(20.0, "20 s");
            cmbT.AddItem(30.0, "30 s");
            cmbT.AddItem(40.0, "40 s");
            cmbT.AddItem(50.0, "50 s");
            cmbT.AddItem(60.0, "60 s");
            cmbT.AddItem(100.0, "100 s");
            cmbT.AddItem(120.0, "2 min");
            cmbT.AddItem(180.0, "3 min");
            // Preset values are seconds, the same unit as TimeoutS; the selection is made before
            // the handler below is attached.
            cmbT.SelectedItem = m_block.TimeoutS;
            cmbT.SelectIndexChanged += cmbT_SelectIndexChanged;
            // Fills the divisor list for the initial period; the null sender makes the handler
            // select the block's stored T rather than the last entry.
            cmbT_SelectIndexChanged(null, null);

        }

        /// <summary>
        /// Candidate divisors come from four ranges with coarser steps: 2–15 by 1, 20–90 by 10,
        /// 100–1950 by 50, 2000–20000 by 100. A divisor is kept only if CalcCycle gives a whole
        /// cycle count in (0, 50000], CalcDivisor lies in [2, 65535) and percDutyActual lies in [0,
        /// 1]. Each entry shows period/divisor and divisor+1; a 10 s period with divisor 20 is
        /// listed as "0.50 s (21)".
        /// </summary>
        void cmbT_SelectIndexChanged(object sender, EventArgs e)
        {
            double cycles = 0;
            cmbResolution.Clear();



            ushort k; ushort divisor; ushort calcDivisor;
            // Used only for entry labels; the loops read the selection again themselves.
            double t = (double)cmbT.SelectedItem;
            int MAX_DIVISOR = 65535;
            double percDutyActual = 0.0;


            for (k = 2; k < 16; k++)
            {
                divisor = k;
                cycles = PWMBlockSA.CalcCycle((double)cmbT.SelectedItem, divisor, m_block.PLCCycle());
                calcDivisor = PWMBlockSA.CalcDivisor(divisor);
                // The 65535.0 literal makes this a floating-point division, so the ratio is not
                // truncated to an integer.
                percDutyActual = (1 - divisor / (65535.0 / calcDivisor)) * 100;
                if (cycles > 0 && cycles <= 50000 && percDutyActual >= 0 && percDutyActual <= 1 && calcDivisor >= 2 && calcDivisor < MAX_DIVISOR)
                {
                    // Exact comparison: any fractional part in the cycle count drops the divisor.
                    if (cycles == Math.Floor(cycles))
                        cmbResolution.AddItem(divisor, String.Format("{0:0.00} s ({1:0}) ", t / divisor, divisor + 1));
                }
            }
            for (k = 20; k < 100; k += 10)
            {
                divisor = k;
                cycles = PWMBlockSA.CalcCycle((double)cmbT.SelectedItem, divisor, m_block.PLCCycle());
                calcDivisor = PWMBlockSA.CalcDivisor(divisor);
                percDutyActual = (1 - divisor / (65535.0 / calcDivisor)) * 100;
                if (cycles > 0 && cycles <= 50000 && percDutyActual >= 0 && percDutyActual <= 1 && calcDivisor >= 2 && calcDivisor < MAX_DIVISOR)
                {
                    if (cycles == Math.Floor(cycles))
                        cmbResolution.AddItem(divisor, String.Format("{0:0.00} s ({1:0}) ", t / divisor, divisor + 1));
                }
            }
            for (k = 100; k < 2000; k += 50)
            {
                divisor = k;
                cycles = PWMBlockSA.CalcCycle((double)cmbT.SelectedItem, divisor, m_block.PLCCycle());
                calcDivisor = PWMBlockSA.CalcDivisor(divisor);
                percDutyActual = (1 - divisor / (65535.0 / calcDivisor)) * 100;
                if (cycles > 0 && cycles <= 50000 && percDutyActual >= 0 && percDutyActual <= 1 && calcDivisor >= 2 && calcDivisor < MAX_DIVISOR)
                {
                    if (cycles == Math.Floor(cycles))
                        cmbResolution.AddItem(divisor, String.Format("{0:0.00} s ({1:0}) ", t / divisor, divisor + 1));
                }
            }
            for (k = 2000; k <= 20000; k += 100)
            {
                divisor = k;
                cycles = PWMBlockSA.CalcCycle((double)cmbT.SelectedItem, divisor, m_block.PLCCycle());
                calcDivisor = PWMBlockSA.CalcDivisor(divisor);
                percDutyActual = (1 - divisor / (65535.0 / calcDivisor)) * 100;
                if (cycles > 0 && cycles <= 50000 && percDutyActual >= 0 && percDutyActual <= 1 && calcDivisor >= 2 && calcDivisor < MAX_DIVISOR)
                {
                    if (cycles == Math.Floor(cycles))
                        cmbResolution.AddItem(divisor, String.Format("{0:0.00} s ({1:0}) ", t / divisor, divisor + 1));
                }
            }
            // Because the loops run upward, a user's change selects the largest divisor that
            // passed; the constructor's null call keeps the stored one.
            if (sender != null)
                cmbResolution.SelectedItem = cmbResolution.GetLastItem();
            else
                cmbResolution.SelectedItem = m_block.T;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Pin p0 = m_block.GetPin("X");
            p0.Type = (Pin.Types)cmbXType.SelectedItem;

            // T must be stored before CalcCycle below, which reads it back together with TimeoutS.
            m_block.T = Convert.ToUInt16(cmbResolution.SelectedItem);
            m_block.TimeoutS = (double)cmbT.SelectedItem;
            // The int cast truncates; divisors taken from the list give whole counts, so nothing
            // is dropped for them.
            int CycleE = (int)PWMBlockSA.CalcCycle(m_block.TimeoutS, m_block.T, m_block.PLCCycle());
            m_block.Cycles = 0;
            // Stores one less than the computed count, e.g. 50 cycles become 49; Cycles is reset
            // to 0 just before.
            m_block.CustomCycles = (ushort)(CycleE - 1);
        }
    }
}
