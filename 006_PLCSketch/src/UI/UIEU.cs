namespace PLCSketch
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Reflection;
    using System.Windows.Forms;

    /// <summary>
    /// A sensor (EU) (used by UIEUList and MainForm.ForcingAndRefill, which reload the sensors
    /// after OK): its settings (name, units, formats, formulas, range, input kind...) one a row and
    /// its linearisation points (X, Y); OK saves it as Name.sen among the shared sensors, or the
    /// project's own ones for a project sensor, in place of the file it had.
    /// </summary>
    public class UIEU : Form
    {
        private EU m_eu;
        private string m_oldname;
        private DataGridView grid = new DataGridView();
        private DataGridView points = new DataGridView();

        public UIEU(EU eu, bool isnew)
        {
            m_eu = eu;
            m_oldname = isnew ? null : eu.Name;
            Setup(grid, 0, 300);
            grid.Columns.Add("name", "");
            grid.Columns.Add("value", "");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[0].Width = 170;
            grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (FieldInfo f in Fields())
                grid.Rows.Add(f.Name, Convert.ToString(f.GetValue(eu)));
            Setup(points, 300, 200);
            points.AllowUserToAddRows = points.AllowUserToDeleteRows = true;
            points.Columns.Add("x", "X");
            points.Columns.Add("y", "Y");
            if (eu.Points != null)
                foreach (EUPoint p in eu.Points)
                    points.Rows.Add(p.X.ToString(), p.Y.ToString());
            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(342, 310, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(423, 310, 75, 25);
            Controls.AddRange(new Control[] { grid, points, ok, cancel });
            CancelButton = cancel;
            ClientSize = new Size(510, 345);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Text = eu.Name;
        }

        private static void Setup(DataGridView g, int left, int width)
        {
            g.SetBounds(left, 0, width, 300);
            g.AllowUserToAddRows = g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
        }

        // The sensor's settings: its public fields of text, number or list type.
        private static System.Collections.Generic.List<FieldInfo> Fields()
        {
            System.Collections.Generic.List<FieldInfo> list = new System.Collections.Generic.List<FieldInfo>();
            foreach (FieldInfo f in typeof(EU).GetFields(BindingFlags.Public | BindingFlags.Instance))
                if (f.FieldType == typeof(string) || f.FieldType.IsPrimitive || f.FieldType.IsEnum)
                    list.Add(f);
            return list;
        }

        private void ok_Click(object sender, EventArgs e)
        {
            int row = 0;
            try
            {
                foreach (FieldInfo f in Fields())
                {
                    string text = Convert.ToString(grid.Rows[row++].Cells[1].Value) ?? "";
                    f.SetValue(m_eu, f.FieldType.IsEnum ? Enum.Parse(f.FieldType, text, true) : Convert.ChangeType(text, f.FieldType));
                }
                m_eu.Points = new System.Collections.ArrayList();
                foreach (DataGridViewRow r in points.Rows)
                {
                    if (r.IsNewRow) continue;
                    EUPoint p = new EUPoint();
                    p.X = double.Parse(Convert.ToString(r.Cells[0].Value));
                    p.Y = double.Parse(Convert.ToString(r.Cells[1].Value));
                    m_eu.Points.Add(p);
                }
                m_eu.Points.Sort();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (m_eu.Name.Trim() == "" || m_eu.Name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
            {
                MessageBox.Show(this, App.Resources.GetString("MESSAGE_NAMEMISSING"), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            string folder = m_eu.CustomProjectEU && App.CurrentProject != null ? App.CurrentProject.Path + "\\Sensori"
                : App.GetDocumentsPath() + "\\" + App.EU_PATH;
            Directory.CreateDirectory(folder);
            if (m_oldname != null && m_oldname != m_eu.Name && File.Exists(folder + "\\" + m_oldname + ".sen"))
                File.Delete(folder + "\\" + m_oldname + ".sen");
            m_eu.Save(folder + "\\" + m_eu.Name + ".sen");
            DialogResult = DialogResult.OK;
        }
    }
}
