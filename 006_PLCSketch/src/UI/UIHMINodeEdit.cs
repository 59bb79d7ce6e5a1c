namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;

    /// <summary>
    /// Properties of an HMI node (used by UIModifyHMITree, which redraws the node
    /// after OK): the node's settings (name, remark, export, access, sampling, formulas, limits...)
    /// one a row, edited as text and taken back on OK.
    /// </summary>
    public class UIHMINodeEdit : Form
    {
        private HMINode m_node;
        private DataGridView grid = new DataGridView();

        public UIHMINodeEdit(HMINode node, bool shownode, Project project, int characters, HMI.ExportTypes exporttype, HMI hmi)
        {
            m_node = node;
            grid.SetBounds(0, 0, 460, 380);
            grid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            grid.AllowUserToAddRows = grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.Columns.Add("name", "");
            grid.Columns.Add("value", "");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[0].Width = 180;
            grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (FieldInfo f in Fields())
                grid.Rows.Add(f.Name, Convert.ToString(f.GetValue(node)));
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
            Text = node.Name;
        }

        // The node's settings: its public fields of text, number or list type.
        private System.Collections.Generic.List<FieldInfo> Fields()
        {
            System.Collections.Generic.List<FieldInfo> list = new System.Collections.Generic.List<FieldInfo>();
            foreach (FieldInfo f in m_node.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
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
                    f.SetValue(m_node, f.FieldType.IsEnum ? Enum.Parse(f.FieldType, text, true) : Convert.ChangeType(text, f.FieldType));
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
}
