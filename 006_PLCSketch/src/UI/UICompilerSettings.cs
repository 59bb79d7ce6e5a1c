namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// A controller's compiler options (used by MainForm.ProgramsAndDebugBar): the option text the
    /// compiler reads (PLCCompilerSettings: %PackedFull, %DisablePacking), with a check box per option.
    /// </summary>
    public class UICompilerSettings : Form
    {
        public UICompilerSettings(PLC plc)
        {
            TextBox txt = new TextBox();
            txt.Text = plc.CompilerSettings;
            txt.SetBounds(12, 12, 316, 20);
            Controls.Add(txt);
            int top = 40;
            foreach (string option in new string[] { "%PackedFull", "%DisablePacking" })
            {
                CheckBox check = new CheckBox();
                check.Text = option.Substring(1);
                check.Checked = txt.Text.Contains(option);
                check.SetBounds(12, top, 316, 20);
                string o = option;
                check.CheckedChanged += delegate
                {
                    txt.Text = check.Checked ? (txt.Text + " " + o).Trim() : txt.Text.Replace(o, "").Trim();
                };
                Controls.Add(check);
                top += 24;
            }
            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(172, top + 8, 75, 25);
            ok.Click += delegate
            {
                if (plc.CompilerSettings != txt.Text && App.CurrentProject != null)
                    App.CurrentProject.Changed = true;
                plc.CompilerSettings = txt.Text;
                DialogResult = DialogResult.OK;
            };
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(253, top + 8, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(340, top + 45);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = plc.Name;
        }
    }
}
