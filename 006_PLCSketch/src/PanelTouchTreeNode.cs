using System.Windows.Forms;
using System.Drawing.Design;

namespace PLCSketch
{
    public class PanelTouchTreeNode : TreeNode
    {
        public PanelTouchTreeNode(OperatorTouchPanel panel)
        {
            // The panel goes in the base Tag, which is where handlers must read it back from.
            this.Tag = panel;
            // Node text joins name and IP, e.g. "Touch (addr)", so both must be set before the
            // node is built.
            this.Text = string.Format("{0} ({1})", panel.Name, panel.IP);
            this.ImageIndex = (int)ImageIndexes.TOUCH;
            this.SelectedImageIndex = this.ImageIndex;
        }
    }
}
