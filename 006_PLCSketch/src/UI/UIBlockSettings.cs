namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;

    /// <summary>
    /// A block's own settings one a row (the public fields its class adds, of text, number, switch
    /// or list type, then the properties named by the subclass), taken back on OK.
    /// </summary>
    public class UIBlockSettings : Form
    {
        private object m_block;
        private string[] m_names;
        private DataGridView grid = new DataGridView();

        public UIBlockSettings(CodeBlock block, params string[] names)
        {
            m_block = block;
            m_names = names;
            grid.SetBounds(0, 0, 420, 340);
            grid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            grid.AllowUserToAddRows = grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.Columns.Add("name", "");
            grid.Columns.Add("value", "");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[0].Width = 160;
            grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (FieldInfo f in Fields())
                grid.Rows.Add(f.Name, Convert.ToString(f.GetValue(block)));
            foreach (string name in m_names)
                grid.Rows.Add(name, Convert.ToString(block.GetType().GetProperty(name).GetValue(block, null)));
            Button ok = new Button();
            ok.Text = "OK";
            ok.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ok.SetBounds(252, 350, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(333, 350, 75, 25);
            ClientSize = new Size(420, 385);
            Controls.AddRange(new Control[] { grid, ok, cancel });
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = cancel;
            StartPosition = FormStartPosition.CenterParent;
            Text = block.Name;
        }

        private System.Collections.Generic.List<FieldInfo> Fields()
        {
            System.Collections.Generic.List<FieldInfo> list = new System.Collections.Generic.List<FieldInfo>();
            foreach (FieldInfo f in m_block.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
                if (f.DeclaringType.IsSubclassOf(typeof(CodeBlock))
                    && (f.FieldType == typeof(string) || f.FieldType.IsPrimitive || f.FieldType.IsEnum))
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
                    f.SetValue(m_block, f.FieldType.IsEnum ? Enum.Parse(f.FieldType, text, true) : Convert.ChangeType(text, f.FieldType));
                }
                foreach (string name in m_names)
                {
                    PropertyInfo p = m_block.GetType().GetProperty(name);
                    p.SetValue(m_block, Convert.ChangeType(Convert.ToString(grid.Rows[row++].Cells[1].Value) ?? "", p.PropertyType), null);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            DialogResult = DialogResult.OK;
        }
    }

    /// <summary>
    /// The live setpoints of a Modulo ROnOff block (used by UIFBDProgram, which
    /// reads them from the device into the block first and writes them back after OK).
    /// </summary>
    public class UISPROnOff : UIBlockSettings
    {
        public UISPROnOff(ROnOffBlock block) : base(block, "Sp", "Bp", "Y1Man", "Y2Man", "Y3Man", "Y4Man", "Auto") { }
    }

    /// <summary>The tuning settings of a PID block (used by UIFBDProgram's PID menu).</summary>
    public class UITunePid : UIBlockSettings
    {
        public UITunePid(PIDBlock block) : base(block) { }
    }
}
