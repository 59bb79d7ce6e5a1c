/*
 * Folder node with a localized caption and a closed-folder icon, used as the parent of program
 * nodes.
 */
using System.Windows.Forms;

namespace PLCSketch
{
    public class ProgramsNode : TreeNode
    {
        public ProgramsNode()
        {
            this.Text = PLCSketch.Resources.ResStrings.STRING_PROGRAMS;
            this.ImageIndex = (int)ImageIndexes.FOLDER_CLOSED;
            this.SelectedImageIndex = this.ImageIndex;
        }
    }
}
