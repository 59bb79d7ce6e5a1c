namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>The text of a sheet's text cell (used by UIFBDProgram).</summary>
    public class UIText : Form
    {
        public UIText(TextCell cell)
        {
            TextBox text = new TextBox();
            text.Multiline = true;
            text.AcceptsReturn = true;
            text.ScrollBars = ScrollBars.Vertical;
            text.Text = cell.Text;
            NumericUpDown size = new NumericUpDown();
            size.DecimalPlaces = 1;
            size.Minimum = 4;
            size.Maximum = 96;
            size.Value = (decimal)Math.Max(4f, Math.Min(96f, cell.FontSize));
            SimpleDialog.Build(this, new string[] { "Testo", "Dimensione" }, new Control[] { text, size });
            text.Height = 80;
            size.Top = text.Bottom + 8;
            foreach (Control c in Controls)
                if (c is Button) c.Top += 60;
            ClientSize = new Size(ClientSize.Width, ClientSize.Height + 60);
            AcceptButton = null;
            FormClosing += delegate
            {
                if (DialogResult != DialogResult.OK) return;
                cell.Text = text.Text;
                cell.FontSize = (float)size.Value;
            };
        }
    }

    /// <summary>
    /// A block's place in its program's execution order (used by UIFBDProgram's
    /// execution-order menu): PrimitiveModule.ExecutionOrder, by which BlockExecutionOrderComparer sorts.
    /// </summary>
    public class UIExeCode : Form
    {
        public UIExeCode(CodeBlock block)
        {
            NumericUpDown order = new NumericUpDown();
            order.Minimum = int.MinValue;
            order.Maximum = int.MaxValue;
            order.Value = block.PrimitiveModule.ExecutionOrder;
            SimpleDialog.Build(this, new string[] { "Ordine" }, new Control[] { order });
            Text = block.Name;
            FormClosing += delegate
            {
                if (DialogResult != DialogResult.OK) return;
                block.PrimitiveModule.ExecutionOrder = (int)order.Value;
                if (App.CurrentProject != null) App.CurrentProject.Changed = true;
            };
        }
    }

    /// <summary>
    /// The chart a watched value goes to (used by UIFBDProgram, which adds the
    /// track to GraphForm and shows it): one of the main window's open charts, or a new one.
    /// </summary>
    public class UISelectGraph : Form
    {
        public UIGraph GraphForm;

        public UISelectGraph(MainForm main)
        {
            ComboBox charts = new ComboBox();
            charts.DropDownStyle = ComboBoxStyle.DropDownList;
            System.Collections.Generic.List<UIGraph> graphs = new System.Collections.Generic.List<UIGraph>();
            foreach (Form f in main.MdiChildren)
                if (f is UIGraph)
                {
                    graphs.Add((UIGraph)f);
                    charts.Items.Add(f.Text);
                }
            charts.Items.Add("(nuovo)");
            charts.SelectedIndex = 0;
            SimpleDialog.Build(this, new string[] { "Grafico" }, new Control[] { charts });
            FormClosing += delegate
            {
                if (DialogResult != DialogResult.OK) return;
                GraphForm = charts.SelectedIndex < graphs.Count ? graphs[charts.SelectedIndex] : new UIGraph(UIGraph.TimeTypes.DATETIME);
            };
        }
    }
}
