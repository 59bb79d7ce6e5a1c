using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    /// <summary>
    /// Edits one ADC channel's calibration in place: input type, gain a, offset b and remote
    /// averaging. OK writes the values into the ADCSetting; Cancel leaves it as it was.
    /// </summary>
    public class UIADCSetting : Form
    {
        private ADCSetting m_setting;
        private ComboBox cmbType;
        private TextBox txtA;
        private TextBox txtB;
        private CheckBox chkAvgRemote;
        private Button btnOK;
        private Button btnCancel;

        public UIADCSetting(string name, ADCSetting setting, PLC plc)
        {
            InitializeComponent();
            m_setting = setting;
            Text = name;
            foreach (ADCSetting.ADCChannelType t in Enum.GetValues(typeof(ADCSetting.ADCChannelType)))
                cmbType.Items.Add(t);
            cmbType.SelectedItem = setting.Type;
            txtA.Text = setting.a.ToString(CultureInfo.InvariantCulture);
            txtB.Text = setting.b.ToString(CultureInfo.InvariantCulture);
            chkAvgRemote.Checked = setting.AvgRemote;
        }

        private void InitializeComponent()
        {
            this.cmbType = new ComboBox();
            this.txtA = new TextBox();
            this.txtB = new TextBox();
            this.chkAvgRemote = new CheckBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            Label lblType = new Label(), lblA = new Label(), lblB = new Label();
            this.SuspendLayout();
            lblType.Text = "Type"; lblType.Location = new Point(12, 15); lblType.Size = new Size(80, 20);
            this.cmbType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbType.Location = new Point(100, 12); this.cmbType.Size = new Size(180, 21);
            lblA.Text = "a"; lblA.Location = new Point(12, 45); lblA.Size = new Size(80, 20);
            this.txtA.Location = new Point(100, 42); this.txtA.Size = new Size(180, 20);
            lblB.Text = "b"; lblB.Location = new Point(12, 75); lblB.Size = new Size(80, 20);
            this.txtB.Location = new Point(100, 72); this.txtB.Size = new Size(180, 20);
            this.chkAvgRemote.Text = "Remote average";
            this.chkAvgRemote.Location = new Point(100, 100); this.chkAvgRemote.Size = new Size(180, 20);
            this.btnOK.Text = "OK"; this.btnOK.Location = new Point(124, 132); this.btnOK.Size = new Size(75, 23);
            this.btnOK.Click += new EventHandler(btnOK_Click);
            this.btnCancel.Text = "Cancel"; this.btnCancel.Location = new Point(205, 132); this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(292, 167);
            this.Controls.AddRange(new Control[] { lblType, cmbType, lblA, txtA, lblB, txtB, chkAvgRemote, btnOK, btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "UIADCSetting";
            this.ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            float a, b;
            if (!float.TryParse(txtA.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out a) ||
                !float.TryParse(txtB.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out b))
            {
                MessageBox.Show(this, "Invalid number", Text, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }
            m_setting.Type = (ADCSetting.ADCChannelType)cmbType.SelectedItem;
            m_setting.a = a;
            m_setting.b = b;
            m_setting.AvgRemote = chkAvgRemote.Checked;
            DialogResult = DialogResult.OK;
        }
    }
}
