namespace PLCSketch.UI
{
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;

    /// <summary>
    /// Compiled memory images of the project's controllers (used by MainForm.ProgramsAndDebugBar/.WindowsAndRunStop,
    /// which read them from the HEX files): one page per controller with a hex dump, 16 bytes a
    /// line from its start address; a controller whose image could not be read shows none.
    /// </summary>
    public class MemoryAreas : Form
    {
        public MemoryAreas(byte[][] content, int[] start, string[] name)
        {
            TabControl tabs = new TabControl();
            tabs.Dock = DockStyle.Fill;
            for (int i = 0; i < content.Length; i++)
            {
                TabPage page = new TabPage(name[i] ?? "?");
                TextBox text = new TextBox();
                text.Multiline = true;
                text.ReadOnly = true;
                text.ScrollBars = ScrollBars.Both;
                text.WordWrap = false;
                text.Font = new Font(FontFamily.GenericMonospace, 9);
                text.Dock = DockStyle.Fill;
                text.Text = content[i] == null ? "" : Dump(content[i], start[i]);
                page.Controls.Add(text);
                tabs.TabPages.Add(page);
            }
            Controls.Add(tabs);
            ClientSize = new Size(640, 480);
            StartPosition = FormStartPosition.CenterParent;
        }

        private static string Dump(byte[] data, int start)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < data.Length; i += 16)
            {
                sb.AppendFormat("{0:X6}:", start + i);
                for (int j = i; j < i + 16 && j < data.Length; j++)
                    sb.AppendFormat(" {0:X2}", data[j]);
                sb.Append("\r\n");
            }
            return sb.ToString();
        }
    }
}
