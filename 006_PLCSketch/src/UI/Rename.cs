namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Asks a new name (for library modules and folders, programs, diagrams,
    /// enum texts). OK keeps it in newName and in the window's Text, which the callers compare
    /// with the old name.
    /// </summary>
    public class Rename : Form
    {
        public TextBox txtName;
        public string newName;

        public Rename(string name)
        {
            newName = name;
            txtName = new TextBox();
            txtName.Text = name;
            txtName.SetBounds(12, 12, 296, 20);
            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(152, 44, 75, 25);
            ok.Click += delegate
            {
                newName = txtName.Text.Trim();
                Text = newName;
                DialogResult = DialogResult.OK;
            };
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(233, 44, 75, 25);
            Controls.AddRange(new Control[] { txtName, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(320, 81);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = name;
        }
    }
}
