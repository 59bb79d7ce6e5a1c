namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// New program of a controller (used by MainForm.m_mnuPLCAddProgram_Click,
    /// which checks the name, adds, saves and opens it): name, kind (FBD or C) and execution mode.
    /// </summary>
    public class CreateProgramForm : Form
    {
        private PLC m_plc;
        private TextBox txtName;
        private ComboBox cmbKind;
        private ComboBox cmbMode;

        public Program Program;

        public CreateProgramForm(PLC plc)
        {
            m_plc = plc;
            txtName = new TextBox();
            int n = plc.ProgramsFile.Count + 1;
            while (plc.ProgramsFile.Contains("Program" + n)) n++;
            txtName.Text = "Program" + n;
            cmbKind = new ComboBox();
            cmbKind.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbKind.Items.AddRange(new object[] { Program.FBDProgramType, Program.CProgramType });
            cmbKind.SelectedIndex = 0;
            cmbMode = new ComboBox();
            cmbMode.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (Program.ExecutionModes m in Enum.GetValues(typeof(Program.ExecutionModes)))
                cmbMode.Items.Add(m);
            cmbMode.SelectedIndex = 0;
            Add("Nome", txtName, 12);
            Add("Tipo", cmbKind, 40);
            Add("Esecuzione", cmbMode, 68);

            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(172, 104, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(253, 104, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(340, 141);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = plc.Name;
        }

        private void Add(string caption, Control box, int top)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 80, 20);
            box.SetBounds(100, top, 228, 20);
            Controls.Add(label);
            Controls.Add(box);
        }

        private void ok_Click(object sender, EventArgs e)
        {
            string name = txtName.Text.Trim();
            if (name == "" || name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0)
            {
                MessageBox.Show(this, App.Resources.GetString("MESSAGE_NAMEMISSING"), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            Program = (string)cmbKind.SelectedItem == Program.CProgramType ? new CProgram() : new FBDProgram();
            Program.PLC = m_plc;
            Program.Name = name;
            Program.ExecutionMode = (Program.ExecutionModes)cmbMode.SelectedItem;
            DialogResult = DialogResult.OK;
        }
    }
}
