using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    /// <summary>
    /// Reads a board's memory through its CPU, used as a bridge (I2C for a local board, RS485 for a
    /// remote one), and shows the bytes. The caller holds the channel open while it is shown.
    /// </summary>
    public class UIDebugBoard : Form
    {
        private BoardProtocol m_protocol;
        private byte m_slot;
        private TextBox txtAddress;
        private NumericUpDown numBytes;
        private Button btnRead;
        private RalroVio.Controls.Buffer bufMemory;
        private Button btnClose;

        public UIDebugBoard(bool local, byte plccode, byte slot)
        {
            InitializeComponent();
            m_protocol = local ? new I2CBoardProtocol(plccode) : new RS485BoardProtocol(plccode);
            m_slot = slot;
            Text = string.Format("Board {0:X2}H", slot);
        }

        private void InitializeComponent()
        {
            this.txtAddress = new TextBox();
            this.numBytes = new NumericUpDown();
            this.btnRead = new Button();
            this.bufMemory = new RalroVio.Controls.Buffer();
            this.btnClose = new Button();
            Label lblAddress = new Label(), lblBytes = new Label();
            this.SuspendLayout();
            lblAddress.Text = "Address (hex)"; lblAddress.Location = new Point(8, 11); lblAddress.Size = new Size(80, 20);
            this.txtAddress.Location = new Point(92, 8); this.txtAddress.Size = new Size(80, 20); this.txtAddress.Text = "0";
            lblBytes.Text = "Bytes"; lblBytes.Location = new Point(184, 11); lblBytes.Size = new Size(40, 20);
            this.numBytes.Location = new Point(228, 8); this.numBytes.Size = new Size(60, 20);
            this.numBytes.Minimum = 1; this.numBytes.Maximum = 128; this.numBytes.Value = 64;
            this.btnRead.Text = "Read"; this.btnRead.Location = new Point(300, 6); this.btnRead.Size = new Size(75, 23);
            this.btnRead.Click += new EventHandler(btnRead_Click);
            this.bufMemory.Location = new Point(8, 36); this.bufMemory.Size = new Size(576, 324);
            this.bufMemory.ReadOnly = true;
            this.btnClose.Text = "Close"; this.btnClose.Location = new Point(509, 368); this.btnClose.Size = new Size(75, 23);
            this.btnClose.DialogResult = DialogResult.Cancel;
            this.CancelButton = this.btnClose;
            this.ClientSize = new Size(592, 399);
            this.Controls.AddRange(new Control[] { lblAddress, txtAddress, lblBytes, numBytes, btnRead, bufMemory, btnClose });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "UIDebugBoard";
            this.ResumeLayout(false);
        }

        private void btnRead_Click(object sender, EventArgs e)
        {
            int address;
            if (!int.TryParse(txtAddress.Text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out address))
                return;
            byte[] buffer = new byte[(int)numBytes.Value];
            bool ok = m_protocol.SetCPUAsProxy() && m_protocol.ReadMemory(m_slot, address, buffer.Length, ref buffer, true);
            m_protocol.ResetCPUAsProxy();
            bufMemory.StartAddress = address;
            bufMemory.Array = buffer;
            bufMemory.DataGood = ok;
        }
    }
}
