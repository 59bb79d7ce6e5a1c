namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// New controller (used by MainForm.m_mnuAddPLC_Click): the user picks a
    /// family (PLC or a class derived straight from it) and a model of it (the family's class or one
    /// derived from it), a name and a code unused in the project, and an area. OK
    /// builds the controller in PLC, bound to the project; the caller adds and saves it.
    /// </summary>
    public class CreatePLCForm : Form
    {
        private Project m_project;
        private ComboBox cmbFamily;
        private ComboBox cmbType;
        private TextBox txtName;
        private NumericUpDown numCode;
        private TextBox txtArea;

        public object PLC;

        public CreatePLCForm(Project project)
        {
            m_project = project;
            cmbFamily = new ComboBox();
            cmbFamily.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbFamily.Sorted = true;
            cmbType = new ComboBox();
            cmbType.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbType.Sorted = true;
            foreach (Type t in typeof(PLC).Assembly.GetTypes())
                if (t == typeof(PLC) || t.BaseType == typeof(PLC))
                    cmbFamily.Items.Add(t.Name);
            cmbFamily.SelectedIndexChanged += delegate
            {
                Type family = typeof(PLC).Assembly.GetType("PLCSketch." + cmbFamily.SelectedItem);
                cmbType.Items.Clear();
                foreach (Type t in typeof(PLC).Assembly.GetTypes())
                    if ((t == family || (family != typeof(PLC) && family.IsAssignableFrom(t))) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null)
                    {
                        cmbType.Items.Add(t.Name);
                        // A model built with its expandable flag (a bus master) is its EX variant.
                        if (t.GetConstructor(new[] { typeof(bool) }) != null) cmbType.Items.Add(t.Name + " EX");
                    }
                cmbType.SelectedItem = family.Name;
                if (cmbType.SelectedIndex < 0 && cmbType.Items.Count > 0) cmbType.SelectedIndex = 0;
            };
            cmbFamily.SelectedItem = "PLC";
            txtName = new TextBox();
            int n = project.PLCs.Count + 1;
            while (NameUsed("PLC" + n)) n++;
            txtName.Text = "PLC" + n;
            numCode = new NumericUpDown();
            numCode.Minimum = 1;
            numCode.Maximum = 254;
            numCode.Value = project.GetNextAvailableDDCCode();
            txtArea = new TextBox();
            Add("Famiglia", cmbFamily, 12);
            Add("Modello", cmbType, 40);
            Add("Nome", txtName, 68);
            Add("Codice", numCode, 96);
            Add("Area", txtArea, 124);

            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(172, 160, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(253, 160, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(340, 197);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = App.Resources.GetString("MENU_PROJECT_ADDPLC");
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

        private bool NameUsed(string name)
        {
            foreach (PLC plc in m_project.PLCs)
                if (plc.Name.ToLower() == name.ToLower()) return true;
            return false;
        }

        private void ok_Click(object sender, EventArgs e)
        {
            string name = txtName.Text.Trim();
            byte code = (byte)numCode.Value;
            if (name == "" || NameUsed(name) || m_project.GetPLCByCode(code) != null || cmbType.SelectedItem == null)
            {
                MessageBox.Show(this, name == "" || NameUsed(name) ? "Nome già usato o vuoto" : "Codice già usato", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            string model = (string)cmbType.SelectedItem;
            Type type = typeof(PLC).Assembly.GetType("PLCSketch." + model.Replace(" EX", ""));
            PLC plc = (PLC)(model.EndsWith(" EX") ? Activator.CreateInstance(type, new object[] { true }) : Activator.CreateInstance(type));
            plc.Project = m_project;
            plc.Name = name;
            plc.Code = code;
            plc.LastWrittenCode = code;
            plc.Area = txtArea.Text.Trim();
            plc.Master = m_project.PLCs.Count == 0;
            PLC = plc;
            DialogResult = DialogResult.OK;
        }
    }
}
