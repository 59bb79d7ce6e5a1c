using System;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;
using Xunit;
using Embedded.Tests.PLCSketchProject;

namespace Embedded.Tests.PLCSketchDevice
{
    /// <summary>
    /// ADC and DAC calibration from the PLC menu (behind the advanced login) on a compact
    /// controller against the device stand-in: the wizard's steps, then Download; the corrections
    /// end up in the board's registers (44 for the inputs, 43 for the outputs).
    /// </summary>
    [Collection("Sketch")]
    public class CalibrationTests : IDisposable
    {
        readonly DeviceJobsTests m_jobs = new DeviceJobsTests();
        public void Dispose() { m_jobs.Dispose(); }

        internal static void Login(PLC p)
        {
            Sketch.Answer(f =>
            {
                Sketch.Get<TextBox>(f, "txtUserName").Text = p.AdvancedUsername;
                Sketch.Get<TextBox>(f, "txtPassword").Text = p.AdvancedPassword;
                Sketch.Ok(f);
            });
        }

        // Pumps the dialog's messages until the button is enabled, then presses it; a dialog
        // whose button stays disabled (a step that failed) is closed.
        static void Press(Form f, string button)
        {
            Control b = Sketch.Get<Control>(f, button);
            for (int i = 0; i < 600 && !b.Enabled; i++) { Application.DoEvents(); Thread.Sleep(50); }
            if (!b.Enabled) f.Close();
            Assert.True(b.Enabled, f.Text + ": " + button);
            Sketch.Click(b);
        }

        static byte[] Register(PLC p, int register, int len)
        {
            return Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try
                {
                    byte[] b = new byte[len];
                    Assert.True(App.Channel.ReadRegister(p.Code, register, 0, len, ref b));
                    return b;
                }
                finally { App.Channel.Close(); }
            });
        }

        // The first input sees each sample as 1.1 x + 20 of its ideal reading x (what the
        // stand-in's input area holds); the fit gives gain 1/1.1 and offset -20.
        [Fact]
        public void AdcCalibration()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            var board = (SmartBoard)plc.Boards.boardslist[0];
            var setting = (ADCSetting)plc.Settings.ADCsSettings[0];
            DialogResult afterWrite = DialogResult.Abort;
            Sketch.Run(() =>
            {
                Login(plc);
                Sketch.Answer(list =>
                {
                    Sketch.Get<ListView>(list, "lswADCs").Items[0].Checked = true;
                    Sketch.Answer(wizard =>
                    {
                        Press(wizard, "btnNext");
                        foreach (float x in setting.Samples)
                        {
                            ushort raw = (ushort)((x * setting.Ca + setting.Cb) * 1.1 + 20);
                            byte[] area = new byte[board.ADCs.Count * 2];
                            for (int i = 0; i < board.ADCs.Count; i++) BitConverter.GetBytes(raw).CopyTo(area, 2 * i);
                            App.Channel.WriteRam(plc.Code, (int)board.ADCAddress, area);
                            Press(wizard, "btnNext");
                            Press(wizard, "btnNext");
                        }
                        Press(wizard, "btnClose");
                    });
                    Press(list, "btnStartTune");
                    Press(list, "btnWrite");
                    afterWrite = list.DialogResult;
                    Press(list, "btnClose");
                });
                Sketch.Click("m_mnuPLCADCTune_Click");
            });
            Assert.Equal(DialogResult.None, afterWrite); // the list stays open after Write
            Assert.InRange(setting.a, 0.9f, 0.92f);
            Assert.InRange(setting.b, -21f, -19f);
            byte[] table = Register(plc, 44, board.AIFarmBuffer.Length);
            Assert.Equal(setting.abin, BitConverter.ToInt16(table, 1));
            Assert.Equal(setting.bbin, BitConverter.ToInt16(table, 3));
        }

        // Tools > ADC tune, Read: the live reading polls the board while its chart is shown;
        // closing the chart stops it, as Stop does, and the list's Close works again.
        [Fact]
        public void ClosingTheLiveChartStopsReadingTheBoard()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            bool charted = false, polling = true;
            Sketch.Run(() =>
            {
                Login(plc);
                Sketch.Answer(list =>
                {
                    Sketch.Answer(chart => { charted = true; chart.Close(); });
                    Press(list, "btnRead");
                    polling = Sketch.Get<System.Windows.Forms.Timer>(list, "tmrPolling").Enabled;
                    if (polling) Press(list, "btnStop");
                    Press(list, "btnClose");
                });
                Sketch.Click("m_mnuPLCADCTune_Click");
            });
            Assert.True(charted);
            Assert.False(polling);
        }

        // A graphic panel's inputs tuned over a direct link (no CPU bridge): the wizard reads them
        // and, stable, offers Next (a board other than the three read directly was read through
        // the bridge, which a direct link has none of: the reading threw).
        [Fact]
        public void PanelInputsAreReadByTheWizardWithoutABridge()
        {
            var plc = m_jobs.Other<PLC_GPANEL_01>("StandAlonePLC");
            bool offered = false;
            Sketch.Run(() =>
            {
                Login(plc);
                Sketch.Answer(list =>
                {
                    Sketch.Get<ListView>(list, "lswADCs").Items[0].Checked = true;
                    Sketch.Answer(wizard =>
                    {
                        Press(wizard, "btnNext");
                        Press(wizard, "btnNext");
                        Press(wizard, "btnNext");
                        offered = true;
                        Press(wizard, "btnClose");
                    });
                    Press(list, "btnStartTune");
                    Press(list, "btnClose");
                });
                Sketch.Click("m_mnuPLCADCTune_Click");
            });
            Assert.True(offered);
        }

        // The compact list opened for the controller alone takes the controller's board: Read
        // charts it (the board was left out and the list threw as it was made).
        [Fact]
        public void CompactListOpenedForTheControllerReadsItsBoard()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            bool charted = false;
            Sketch.Run(() =>
            {
                Sketch.Answer(list =>
                {
                    Sketch.Answer(chart => { charted = true; chart.Close(); });
                    Press(list, "btnRead");
                    Press(list, "btnClose");
                });
                new global::PLCSketch.UI.UITuneCompactADCs(plc).ShowDialog(Sketch.Form);
            });
            Assert.True(charted);
        }

        // A 0-10 V input (four samples) and a 4-20 mA input (two) tuned together: the wizard opens
        // on the controller and offers Next (it threw as it was made).
        [Fact]
        public void AdcWizardOpensForInputsWithDifferentSampleCounts()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            var volts = new ADCSetting { Name = "AI1", Type = ADCSetting.ADCChannelType.INPUT_010V };
            var amps = new ADCSetting { Name = "AI2", Type = ADCSetting.ADCChannelType.INPUT_420mA };
            volts.SetDefault();
            amps.SetDefault();
            var inputs = new System.Collections.ArrayList { volts, amps };
            bool offered = false;
            Sketch.Run(() =>
            {
                var wizard = new global::PLCSketch.UI.UIADCTuning(ref inputs, plc);
                Sketch.Answer(f => { offered = Sketch.Get<Control>(f, "btnNext").Enabled; f.Close(); });
                wizard.ShowDialog(Sketch.Form);
                App.Channel.Close();
            });
            Assert.True(offered);
        }

        // Advanced properties, DAC tune of a stand-alone controller's outputs: the meter's reading
        // is typed with its decimals (the box took digits alone: 2.1 became 21).
        [Fact]
        public void DacWizardTakesAReadingWithDecimals()
        {
            var plc = m_jobs.Other<PLC_IO22MIXR10K>("StandAlonePLC");
            var board = (BoardBase)plc.Boards.boardslist[0];
            var outputs = new System.Collections.ArrayList(board.DACs);
            string typed = null;
            Sketch.Run(() =>
            {
                var wizard = new global::PLCSketch.UI.UIDACRemoteTuning(ref outputs, board, null);
                Sketch.Answer(f =>
                {
                    Control box = Sketch.Get<Control[]>(f, "m_textboxes")[0];
                    foreach (char c in "2.1")
                    {
                        var m = System.Windows.Forms.Message.Create(box.Handle, 0x102, (IntPtr)c, IntPtr.Zero);
                        typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { m });
                    }
                    typed = box.Text;
                    f.Close();
                });
                wizard.ShowDialog(Sketch.Form);
            });
            Assert.Equal("2.1", typed);
        }

        // Tools > DAC tune: the first outputs are checked, one per reading of a step, and each
        // step of the wizard (2 V, then 8 V) types what the meter reads on them; then Write.
        void TuneDacs(CPUC_IOMIX010V plc, params string[][] steps)
        {
            Sketch.Run(() =>
            {
                Login(plc);
                Sketch.Answer(list =>
                {
                    for (int i = 0; i < steps[0].Length; i++)
                        Sketch.Get<ListView>(list, "lswDACs").Items[i].Checked = true;
                    Sketch.Answer(wizard =>
                    {
                        Press(wizard, "btnNext");
                        foreach (string[] measured in steps)
                        {
                            Press(wizard, "btnNext");
                            for (int i = 0; i < measured.Length; i++)
                                Sketch.Get<Control[]>(wizard, "m_textboxes")[i].Text = measured[i];
                            Press(wizard, "btnNext");
                        }
                        Press(wizard, "btnClose");
                    });
                    Press(list, "btnStartTune");
                    Press(list, "btnWrite");
                    Press(list, "btnClose");
                });
                Sketch.Click("m_mnuPLCDACTune_Click");
            });
        }

        // The outputs are driven to 2 V and 8 V; the meter reads 2.1 V and 7.9 V. The fit
        // y = 1.0345 x - 0.172 goes into the table as (a - 1) * 65536 and b * 6553.6.
        [Fact]
        public void DacCalibration()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            var board = (SmartBoard)plc.Boards.boardslist[0];
            TuneDacs(plc, new[] { "2.1" }, new[] { "7.9" });
            byte[] table = Register(plc, 43, board.AOFarmBuffer.Length);
            Assert.Equal(2260, BitConverter.ToInt16(table, 1));
            Assert.Equal(-1130, BitConverter.ToInt16(table, 3));
        }

        // Two outputs tuned at once: the first reads 2.1 V and 7.9 V, the second reads true (gain 1,
        // offset 0); each output's slot in the table gets its own correction.
        [Fact]
        public void DacCalibrationOfTwoOutputs()
        {
            var plc = m_jobs.Other<CPUC_IOMIX010V>("DDCCompact");
            var board = (SmartBoard)plc.Boards.boardslist[0];
            TuneDacs(plc, new[] { "2.1", "2" }, new[] { "7.9", "8" });
            byte[] table = Register(plc, 43, board.AOFarmBuffer.Length);
            Assert.Equal(2260, BitConverter.ToInt16(table, 1));
            Assert.Equal(0, BitConverter.ToInt16(table, 5));
            Assert.Equal(0, BitConverter.ToInt16(table, 7));
        }
    }
}
