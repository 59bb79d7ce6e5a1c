namespace PLCSketch.UI
{
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// Report of an exception nothing caught (used by App's unhandled-exception
    /// handler): the report text, to read and copy, and a Close button.
    /// </summary>
    public class UIUnhandledException : Form
    {
        public UIUnhandledException(string report, UnhandledExceptionEventArgs e)
        {
            TextBox text = new TextBox();
            text.Multiline = true;
            text.ReadOnly = true;
            text.ScrollBars = ScrollBars.Both;
            text.WordWrap = false;
            text.Text = report;
            text.SetBounds(8, 8, 584, 340);
            text.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            Button close = new Button();
            close.Text = "OK";
            close.DialogResult = DialogResult.OK;
            close.SetBounds(517, 356, 75, 25);
            close.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            Controls.Add(text);
            Controls.Add(close);
            AcceptButton = CancelButton = close;
            ClientSize = new System.Drawing.Size(600, 389);
            StartPosition = FormStartPosition.CenterScreen;
            Text = Application.ProductName + (e.IsTerminating ? " (terminating)" : "");
        }
    }
}
