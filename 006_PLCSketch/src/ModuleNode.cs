/*
 * Tree node that wraps a RalroVio diagram, labelled with its name; the typed Tag field hides
 * TreeNode.Tag, which stays unset.
 */
using System.Windows.Forms;

namespace PLCSketch
{
    public class ModuleNode : TreeNode
    {
        public RalroVio.Controls.Diagram Tag;
        public string FileName;

        public ModuleNode(RalroVio.Controls.Diagram diagram)
        {
            this.Tag = diagram;
            this.Text = diagram.Name;
            this.SelectedImageIndex = this.ImageIndex;
        }

    }
}
