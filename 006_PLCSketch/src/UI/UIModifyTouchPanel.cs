namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;

    /// <summary>
    /// Settings of a touch panel (used by MainForm.PanelTouch, which puts Panel in
    /// the old one's place after OK): a copy of the panel whose settings (name, address, pages shown,
    /// Wi-Fi, channels...) are listed one a row and edited as text; OK takes them back into the copy.
    /// </summary>
    public class UIModifyTouchPanel : Form
    {
        public OperatorTouchPanel Panel;
        private DataGridView grid = new DataGridView();

        public UIModifyTouchPanel(OperatorTouchPanel panel, Project project)
        {
            Panel = (OperatorTouchPanel)panel.Clone();
            grid.SetBounds(0, 0, 460, 380);
            grid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            grid.AllowUserToAddRows = grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.Columns.Add("name", "");
            grid.Columns.Add("value", "");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[0].Width = 180;
            grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (MemberInfo m in Members())
                grid.Rows.Add(m.Name, Convert.ToString(Get(m)));
            Button ok = new Button();
            ok.Text = "OK";
            ok.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ok.SetBounds(292, 390, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(373, 390, 75, 25);
            ClientSize = new Size(460, 425);
            Controls.AddRange(new Control[] { grid, ok, cancel });
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancel;
            StartPosition = FormStartPosition.CenterParent;
            Text = panel.Name;
        }

        // The panel's settings: its public fields and properties of text, number, switch or list type.
        private System.Collections.Generic.List<MemberInfo> Members()
        {
            System.Collections.Generic.List<MemberInfo> list = new System.Collections.Generic.List<MemberInfo>();
            foreach (MemberInfo m in typeof(OperatorTouchPanel).GetMembers(BindingFlags.Public | BindingFlags.Instance))
            {
                Type t = m is FieldInfo ? ((FieldInfo)m).FieldType : m is PropertyInfo && ((PropertyInfo)m).CanWrite ? ((PropertyInfo)m).PropertyType : null;
                if (t != null && (t == typeof(string) || t.IsPrimitive || t.IsEnum))
                    list.Add(m);
            }
            return list;
        }

        private object Get(MemberInfo m)
        {
            return m is FieldInfo ? ((FieldInfo)m).GetValue(Panel) : ((PropertyInfo)m).GetValue(Panel, null);
        }

        private void ok_Click(object sender, EventArgs e)
        {
            int row = 0;
            foreach (MemberInfo m in Members())
            {
                string text = Convert.ToString(grid.Rows[row++].Cells[1].Value) ?? "";
                Type t = m is FieldInfo ? ((FieldInfo)m).FieldType : ((PropertyInfo)m).PropertyType;
                object value;
                try
                {
                    value = t.IsEnum ? Enum.Parse(t, text, true) : Convert.ChangeType(text, t);
                }
                catch (Exception)
                {
                    MessageBox.Show(this, m.Name + ": " + text, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (m is FieldInfo) ((FieldInfo)m).SetValue(Panel, value);
                else ((PropertyInfo)m).SetValue(Panel, value, null);
            }
            DialogResult = DialogResult.OK;
        }
    }
}
