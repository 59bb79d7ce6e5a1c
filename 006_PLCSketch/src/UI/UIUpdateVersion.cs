namespace PLCSketch.UI
{
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// A newer version is out (used by MainForm.ForcingAndRefill's update check): its
    /// description and features and the link to download it. OK means the user goes to update
    /// (the caller then closes the program).
    /// </summary>
    public class UIUpdateVersion : Form
    {
        public UIUpdateVersion(UpdateConfig config)
        {
            TextBox text = new TextBox();
            text.Multiline = true;
            text.ReadOnly = true;
            text.ScrollBars = ScrollBars.Vertical;
            text.Text = config.VersionDescription + "\r\n\r\n" + config.Features;
            text.SetBounds(12, 12, 396, 160);
            LinkLabel link = new LinkLabel();
            link.Text = config.Download;
            link.SetBounds(12, 180, 396, 20);
            link.LinkClicked += delegate { Process.Start(config.Download); };
            Button ok = new Button();
            ok.Text = "OK";
            ok.DialogResult = DialogResult.OK;
            ok.SetBounds(252, 208, 75, 25);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(333, 208, 75, 25);
            Controls.AddRange(new Control[] { text, link, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(420, 245);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = Application.ProductName;
        }
    }
}
