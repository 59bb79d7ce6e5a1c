using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    /// <summary>
    /// Shows byte buffers side by side, one tab each with its title and start address. Buffers
    /// flagged in lost are edited in place (the caller keeps them on OK); the others are shown
    /// read-only.
    /// </summary>
    public class UIModifyBuffer : Form
    {
        private byte[][] m_buffers;
        private TabControl tabBuffers;
        private Button btnOK;
        private Button btnCancel;

        public byte[][] Buffers
        {
            get { return m_buffers; }
        }

        public UIModifyBuffer(byte[][] buffers, int[] addrs, string[] titles, bool[] lost)
        {
            InitializeComponent();
            m_buffers = buffers;
            for (int i = 0; i < buffers.Length; i++)
            {
                TabPage page = new TabPage(titles[i]);
                RalroVio.Controls.Buffer buffer = new RalroVio.Controls.Buffer();
                buffer.Dock = DockStyle.Fill;
                buffer.StartAddress = addrs[i];
                buffer.Array = buffers[i];
                buffer.ReadOnly = !lost[i];
                page.Controls.Add(buffer);
                tabBuffers.TabPages.Add(page);
            }
        }

        private void InitializeComponent()
        {
            this.tabBuffers = new TabControl();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.tabBuffers.Location = new Point(8, 8);
            this.tabBuffers.Size = new Size(576, 352);
            this.tabBuffers.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.btnOK.Text = "OK"; this.btnOK.Location = new Point(428, 368); this.btnOK.Size = new Size(75, 23);
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.Text = "Cancel"; this.btnCancel.Location = new Point(509, 368); this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(592, 399);
            this.Controls.AddRange(new Control[] { tabBuffers, btnOK, btnCancel });
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "UIModifyBuffer";
            this.Text = "Buffer";
            this.ResumeLayout(false);
        }
    }
}
