namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Properties of one I/O channel of a controller (used by MainForm.ModesAndTrees, which
    /// then renames the boards and carries the remark and the sensor into the channel's variable):
    /// the channel's remark; for an analog input its sensor among the EUs fit for its input and its
    /// average samples, for an analog output whether its actuator is digital (what the lists show).
    /// </summary>
    public class UIIOChannel : Form
    {
        protected IO m_io;
        private TextBox txtRemark;
        private ComboBox cmbSensor;
        private NumericUpDown numSamples;
        private CheckBox chkDigital;
        private System.Collections.Generic.List<EU> m_sensors = new System.Collections.Generic.List<EU>();

        public UIIOChannel(IO io, PLC plc)
        {
            m_io = io;
            Text = io.Name;
            txtRemark = new TextBox();
            txtRemark.Text = io.Remark;
            Add("Descrizione", txtRemark, 12);
            ADC adc = io as ADC;
            if (adc != null)
            {
                cmbSensor = new ComboBox();
                cmbSensor.DropDownStyle = ComboBoxStyle.DropDownList;
                foreach (EU eu in App.EUs)
                    if ((eu.CompatibleHardwareType & adc.CompatibleHardwareType) != 0)
                    {
                        m_sensors.Add(eu);
                        cmbSensor.Items.Add(eu.Name);
                        if (eu.ID == adc.SensorID) cmbSensor.SelectedIndex = cmbSensor.Items.Count - 1;
                    }
                Add("Sensore", cmbSensor, 40);
                numSamples = new NumericUpDown();
                numSamples.Maximum = 255;
                numSamples.Value = adc.Samples;
                Add("Media", numSamples, 68);
            }
            DAC dac = io as DAC;
            if (dac != null)
            {
                chkDigital = new CheckBox();
                chkDigital.Checked = dac.Digital;
                Add("Digitale", chkDigital, 40);
            }
            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(252, 104, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(333, 104, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(420, 141);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
        }

        private void Add(string caption, Control box, int top)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 80, 20);
            box.SetBounds(100, top, 308, 20);
            Controls.Add(label);
            Controls.Add(box);
        }

        private void ok_Click(object sender, EventArgs e)
        {
            m_io.Remark = txtRemark.Text;
            if (cmbSensor != null && cmbSensor.SelectedIndex >= 0)
                ((ADC)m_io).SensorID = m_sensors[cmbSensor.SelectedIndex].ID;
            if (numSamples != null)
                ((ADC)m_io).Samples = (byte)numSamples.Value;
            if (chkDigital != null)
                ((DAC)m_io).Digital = chkDigital.Checked;
            DialogResult = DialogResult.OK;
        }
    }

    public class UIADC : UIIOChannel
    {
        public UIADC(ADC adc, PLC plc) : base(adc, plc) { }
    }

    public class UIDAC : UIIOChannel
    {
        public UIDAC(DAC dac, PLC plc) : base(dac, plc) { }
    }

    public class UIDI : UIIOChannel
    {
        public UIDI(DI di, PLC plc) : base(di, plc) { }
    }

    public class UIDO : UIIOChannel
    {
        public UIDO(DO dO, PLC plc) : base(dO, plc) { }
    }
}
