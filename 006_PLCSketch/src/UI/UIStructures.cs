namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>
    /// The project's structures (used by MainForm.WindowsAndRunStop): add, rename (through
    /// Project.ModifyStructure, which renames the variables' references) and remove (through
    /// Project.RemoveStructure) structures, and add or remove their fields (name, type, remark).
    /// </summary>
    public class UIStructures : Form
    {
        private static readonly Pin.Types[] FieldTypes = { Pin.Types.BOOL, Pin.Types.BYTE, Pin.Types.SIGNED_BYTE, Pin.Types.SHORT,
            Pin.Types.UNSIGNED_SHORT, Pin.Types.INT, Pin.Types.UNSIGNED_INT, Pin.Types.LONG, Pin.Types.UNSIGNED_LONG,
            Pin.Types.FLOAT, Pin.Types.DOUBLE, Pin.Types.STRING, Pin.Types.DATETIME };

        private Project m_project;
        private ListBox lstStructures = new ListBox();
        private ListView lswAtoms = new ListView();
        private TextBox txtName = new TextBox();
        private ComboBox cmbType = new ComboBox();
        private TextBox txtRemark = new TextBox();

        public UIStructures(Project project)
        {
            m_project = project;
            lstStructures.SetBounds(12, 12, 180, 300);
            foreach (StructType s in project.Structures) lstStructures.Items.Add(s.Name);
            lstStructures.SelectedIndexChanged += delegate { FillAtoms(); };
            lswAtoms.View = View.Details;
            lswAtoms.FullRowSelect = true;
            lswAtoms.Columns.Add("Nome", 120);
            lswAtoms.Columns.Add("Tipo", 110);
            lswAtoms.Columns.Add("Descrizione", 150);
            lswAtoms.SetBounds(204, 12, 400, 240);
            txtName.SetBounds(204, 262, 120, 20);
            cmbType.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (Pin.Types t in FieldTypes) cmbType.Items.Add(t.ToString());
            cmbType.SelectedIndex = 0;
            cmbType.SetBounds(330, 262, 110, 20);
            txtRemark.SetBounds(446, 262, 158, 20);
            Controls.AddRange(new Control[] { lstStructures, lswAtoms, txtName, cmbType, txtRemark });

            AddButton("Nuova", 12, 320, delegate
            {
                string name = NewName();
                Rename dlg = new Rename(name);
                if (dlg.ShowDialog(this) != DialogResult.OK || dlg.newName == "" || m_project.GetStructure(dlg.newName) != null) return;
                StructType s = new StructType();
                s.Name = dlg.newName;
                m_project.Structures.Add(s);
                lstStructures.Items.Add(s.Name);
                lstStructures.SelectedIndex = lstStructures.Items.Count - 1;
                m_project.Changed = true;
            });
            AddButton("Rinomina", 72, 320, delegate
            {
                StructType s = Selected();
                if (s == null) return;
                Rename dlg = new Rename(s.Name);
                if (dlg.ShowDialog(this) != DialogResult.OK || dlg.newName == "" || m_project.GetStructure(dlg.newName) != null) return;
                m_project.ModifyStructure(s.Name, dlg.newName);
                s.Name = dlg.newName;
                lstStructures.Items[lstStructures.SelectedIndex] = s.Name;
                m_project.Changed = true;
            });
            AddButton("Rimuovi", 132, 320, delegate
            {
                StructType s = Selected();
                if (s == null) return;
                m_project.RemoveStructure(s);
                lstStructures.Items.RemoveAt(lstStructures.SelectedIndex);
                lswAtoms.Items.Clear();
                m_project.Changed = true;
            });
            AddButton("Aggiungi campo", 204, 290, delegate
            {
                StructType s = Selected();
                if (s == null || txtName.Text.Trim() == "" || s.GetAtom(txtName.Text.Trim()) != null) return;
                s.AddAtom(txtName.Text.Trim(), txtRemark.Text, FieldTypes[cmbType.SelectedIndex]);
                FillAtoms();
                m_project.Changed = true;
            });
            AddButton("Rimuovi campo", 330, 290, delegate
            {
                StructType s = Selected();
                if (s == null || lswAtoms.SelectedItems.Count == 0) return;
                s.Atoms.Remove(lswAtoms.SelectedItems[0].Tag);
                FillAtoms();
                m_project.Changed = true;
            });
            Button close = AddButton("Chiudi", 529, 320, null);
            close.DialogResult = DialogResult.OK;
            CancelButton = close;
            ClientSize = new Size(616, 357);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = project.Name;
        }

        private Button AddButton(string caption, int left, int top, EventHandler click)
        {
            Button b = new Button();
            b.Text = caption;
            b.SetBounds(left, top, caption.Length > 8 ? 120 : 75, 25);
            if (click != null) b.Click += click;
            Controls.Add(b);
            return b;
        }

        private StructType Selected()
        {
            return lstStructures.SelectedItem == null ? null : m_project.GetStructure((string)lstStructures.SelectedItem);
        }

        private string NewName()
        {
            int n = m_project.Structures.Count + 1;
            while (m_project.GetStructure("Struct" + n) != null) n++;
            return "Struct" + n;
        }

        private void FillAtoms()
        {
            lswAtoms.Items.Clear();
            StructType s = Selected();
            if (s == null) return;
            foreach (Atom a in s.Atoms)
            {
                ListViewItem item = new ListViewItem(new string[] { a.Name, a.Type.ToString(), a.Remark });
                item.Tag = a;
                lswAtoms.Items.Add(item);
            }
        }
    }
}
