namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Text to find and text to put in its place in the descriptions of an HMI branch (written
    /// from its caller, UIModifyHMITree).
    /// </summary>
    public class UISubstitute : Form
    {
        private TextBox txtOriginal = new TextBox();
        private TextBox txtNew = new TextBox();

        public string OriginalString { get { return txtOriginal.Text; } }
        public string NewString { get { return txtNew.Text; } }

        public UISubstitute()
        {
            SimpleDialog.Build(this, new string[] { "Cerca", "Sostituisci con" }, new Control[] { txtOriginal, txtNew });
        }
    }

    /// <summary>
    /// Offset to add to the addresses of an HMI branch (used by UIModifyHMITree,
    /// which takes 1..9999).
    /// </summary>
    public class UIOffsetSubstitute : Form
    {
        private NumericUpDown numOffset = new NumericUpDown();

        public int Offset { get { return (int)numOffset.Value; } }

        public UIOffsetSubstitute()
        {
            numOffset.Maximum = 9999;
            SimpleDialog.Build(this, new string[] { "Offset" }, new Control[] { numOffset });
        }
    }

    /// <summary>Lays out a small OK/Cancel dialog of captioned fields.</summary>
    internal static class SimpleDialog
    {
        internal static void Build(Form form, string[] captions, Control[] boxes)
        {
            int top = 12;
            for (int i = 0; i < boxes.Length; i++, top += 28)
            {
                Label label = new Label();
                label.Text = captions[i];
                label.SetBounds(12, top + 3, 100, 20);
                boxes[i].SetBounds(120, top, 220, 20);
                form.Controls.Add(label);
                form.Controls.Add(boxes[i]);
            }
            Button ok = new Button();
            ok.Text = "OK";
            ok.DialogResult = DialogResult.OK;
            ok.SetBounds(184, top + 8, 75, 25);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(265, top + 8, 75, 25);
            form.Controls.Add(ok);
            form.Controls.Add(cancel);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
            form.ClientSize = new Size(352, top + 45);
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.StartPosition = FormStartPosition.CenterParent;
            form.MaximizeBox = form.MinimizeBox = false;
            form.Text = Application.ProductName;
        }
    }
}
