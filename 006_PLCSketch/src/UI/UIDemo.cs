namespace PLCSketch.UI
{
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>The notice the demo timer shows (used by MainForm.ModesAndTrees).</summary>
    public class UIDemo : Form
    {
        public UIDemo()
        {
            Label label = new Label();
            label.Text = Application.ProductName + " - Demo";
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
            StartPosition = FormStartPosition.CenterScreen;
            Text = Application.ProductName;
        }
    }
}
