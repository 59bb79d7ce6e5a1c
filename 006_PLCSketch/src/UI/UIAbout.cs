namespace PLCSketch.UI
{
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>The About box (used by MainForm.ProjectLoadSave): program name and version.</summary>
    public class UIAbout : Form
    {
        public UIAbout()
        {
            Label label = new Label();
            label.Text = Application.ProductName + "\r\n" + Application.ProductVersion;
            label.SetBounds(12, 12, 296, 40);
            Button ok = new Button();
            ok.Text = "OK";
            ok.DialogResult = DialogResult.OK;
            ok.SetBounds(233, 60, 75, 25);
            Controls.Add(label);
            Controls.Add(ok);
            AcceptButton = CancelButton = ok;
            ClientSize = new Size(320, 97);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = Application.ProductName;
        }
    }
}
