namespace PLCSketch
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Editor window of a C program (used by MainForm.ProgramsAndDebugBar which opens it as an
    /// MDI child and MainForm.Explorer which finds it by Program): the program's code, kept in the program
    /// as it is typed and saved with it.
    /// </summary>
    public class UICProgram : Form
    {
        public CProgram Program;

        public UICProgram(CProgram program)
        {
            Program = program;
            TextBox code = new TextBox();
            code.Multiline = true;
            code.AcceptsTab = true;
            code.AcceptsReturn = true;
            code.ScrollBars = ScrollBars.Both;
            code.WordWrap = false;
            code.Font = new Font(FontFamily.GenericMonospace, 10);
            code.Dock = DockStyle.Fill;
            code.Text = (program.Code ?? "").Replace("\r\n", "\n").Replace("\n", "\r\n");
            code.TextChanged += delegate
            {
                Program.Code = code.Text.Replace("\r\n", "\n");
                if (App.CurrentProject != null) App.CurrentProject.Changed = true;
            };
            Controls.Add(code);
            Text = program.Name;
            ClientSize = new Size(640, 480);
        }
    }
}
