using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    /// <summary>
    /// Edits an alarm variable (used by UIVariables.btnModify_Click). The alarm's
    /// name and address are fixed (EV.n.b); its text is the Remark, which the print-out lists and
    /// the compiler syncs to the tele alarms. OK writes the text back into the variable.
    /// </summary>
    public class UIModifyAlarm : Form
    {
        private AlarmVariable m_alarm;
        private Label lblName;
        private Label lblRemark;
        private TextBox txtRemark;
        private Button btnOK;
        private Button btnCancel;

        public UIModifyAlarm(AlarmVariable alarm)
        {
            m_alarm = alarm;
            InitializeComponent();
            lblName.Text = alarm.Name;
            txtRemark.Text = alarm.Remark;
        }

        private void InitializeComponent()
        {
            this.lblName = new Label();
            this.lblRemark = new Label();
            this.txtRemark = new TextBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.lblName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
            this.lblName.Location = new Point(12, 12);
            this.lblName.Size = new Size(296, 16);
            this.lblRemark.Text = "Descrizione allarme";
            this.lblRemark.Location = new Point(12, 36);
            this.lblRemark.Size = new Size(296, 16);
            this.txtRemark.Location = new Point(12, 54);
            this.txtRemark.Size = new Size(296, 20);
            this.btnOK.Text = "OK";
            this.btnOK.Location = new Point(152, 86);
            this.btnOK.Size = new Size(75, 25);
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Text = "Annulla";
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(233, 86);
            this.btnCancel.Size = new Size(75, 25);
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(320, 123);
            this.Controls.AddRange(new Control[] { lblName, lblRemark, txtRemark, btnOK, btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Modifica allarme";
            this.ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            m_alarm.Remark = txtRemark.Text;
            DialogResult = DialogResult.OK;
        }
    }
}
