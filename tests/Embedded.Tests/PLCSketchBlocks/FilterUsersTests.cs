using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using Embedded.Tests.PLCSketchProject;
using Embedded.Tests.PLCSketchDevice;
using Xunit;

namespace Embedded.Tests.PLCSketchBlocks
{
    // Dialogs whose boxes take their filter by a name that other dialogs need as another filter: a
    // value typed into the box as a user types it (each key through the box's filter), OK, and the
    // value is in the model.
    [Collection("Sketch")]
    public class FilterUsersTests
    {
        // Keys typed over a box's text: each a WM_CHAR to the box's window procedure, as X sends it.
        internal static void Type(Form f, string box, string keys)
        {
            var t = Sketch.Get<TextBox>(f, box);
            t.Focus();
            t.SelectAll();
            foreach (char c in keys)
            {
                var m = System.Windows.Forms.Message.Create(t.Handle, 0x102, (IntPtr)c, IntPtr.Zero);
                typeof(Control).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(t, new object[] { m });
            }
        }

        // PLC > Modify, Advanced (behind the advanced login for a stand-alone controller): act answers
        // the controller's dialog; one that its OK left open the user cancels. Modify is cancelled.
        internal static void Advanced(PLC plc, Action<Form> act)
        {
            Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag == plc);
            Sketch.Form.CurrentPLC = plc;
            Sketch.Answer(f => { Sketch.Click(Sketch.Get<Control>(f, "btnAdvanced")); Sketch.Click(Sketch.Get<Control>(f, "btnCancel")); });
            if (plc is StandAlonePLC) CalibrationTests.Login(plc);
            Sketch.Answer(f =>
            {
                try { act(f); }
                finally { if (f.Visible && f.DialogResult == DialogResult.None) Sketch.Click(Sketch.Get<Control>(f, "btnCancel")); }
            });
            Sketch.Click("m_mnuPLCModify_Click");
        }

        internal static void Page(Form f, string tab, string page)
        {
            Sketch.Get<TabControl>(f, tab).SelectedTab = Sketch.Get<TabPage>(f, page);
        }

        // A DDC's network address is typed in decimal, octet by octet (OK read each octet box as a
        // byte: the hex filter's int threw).
        [Fact]
        public void DdcNetworkAddressIsTyped()
        {
            var ddc = (DDCWce)Sketch.Run(() => { ProjectJobsTests.NewProject(); return ProjectJobsTests.AddPLC("DDCWce", "DDCModuloWce", "Rete"); });
            Sketch.Run(() => Advanced(ddc, f => { Page(f, "tab", "tabNetwork"); Type(f, "txtIP2", "10"); Type(f, "txtIP3", "200"); Sketch.Ok(f); }));
            Assert.Equal(new byte[] { 10, 200 }, new[] { ddc.GetIP(0, 2), ddc.GetIP(0, 3) });
        }

        // A DDC's Modbus TCP port (OK read the port box as ushort: the text filter's string fell back to 502).
        [Fact]
        public void DdcModbusTcpPortIsTyped()
        {
            var ddc = (DDCWce)Sketch.Run(() => { ProjectJobsTests.NewProject(); return ProjectJobsTests.AddPLC("DDCWce", "DDCModuloWce", "Modbus"); });
            Sketch.Run(() => Advanced(ddc, f => { Page(f, "tab", "tabModbus"); Type(f, "txtModbusTCPPort", "5020"); Sketch.Ok(f); }));
            Assert.Equal(5020, ddc.ModbusTCPTCPPort);
        }

        // A stand-alone controller's analog board: a diagnostic mask typed, OK (the serial number box,
        // read as uint for any ADC board, threw; the user's Cancel then put the board's buffers back).
        [Fact]
        public void StandAloneAnalogBoardAdvancedPropertiesAreKept()
        {
            PLC plc = Sketch.Run(() => { ProjectJobsTests.NewProject(); return ProjectJobsTests.AddPLC("StandAlonePLC", "PLC_A202010V", "Analogico"); });
            Sketch.Run(() => Advanced(plc, f => { Type(f, "txtDiagnosticMask1", "7f"); Sketch.Ok(f); }));
            Assert.Equal(0x7F, ((BoardBase)plc.Boards.boardslist[0]).MaskDiagnostic1);
        }

        // Historians > properties, Columns, add a value column: its formula is typed (the numeric
        // filter took none of "Me/").
        [Fact]
        public void HistorianColumnFormulaIsTyped()
        {
            var column = Sketch.Run(() =>
            {
                ProjectJobsTests.NewProject();
                Sketch.Select(n => n is HistoriansNode);
                Sketch.Click("m_mnuSupervisionAddHistorian_Click");
                var historian = (SelriVo.Historian.HistorianDataTable)Sketch.Explorer.SelectedNode.Tag;
                Sketch.Answer(f =>
                {
                    Sketch.Get<global::RalroVio.Controls.SelectBox>(f, "cmbCacheSize").SelectedItem = 10;
                    Page(f, "tabControl1", "tabPage2");
                    Sketch.Click(Sketch.Get<Button>(f, "btnAddSimpleCol"));
                    Sketch.Click(Sketch.Get<Control>(f, "btnOk"));
                }, f => { Type(f, "txtVFormula", "Me/100"); Sketch.Click(Sketch.Get<Control>(f, "btnOk")); });
                Sketch.Click("m_mnuHistorianProperty_Click");
                return historian.HistorianMetacolumns.Cast<SelriVo.Historian.HistorianMC>().Single();
            });
            Assert.Equal("Me/100", column.Formula);
        }
    }
}
