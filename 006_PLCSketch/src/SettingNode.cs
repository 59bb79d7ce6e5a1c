/*
 * Generic tree node whose payload, icon and caption are all passed in, using the same icon when
 * selected.
 */
using System.Windows.Forms;

namespace PLCSketch
{
    public class SettingNode : TreeNode
    {
        public SettingNode(object tag, int imageindex, string text)
        {
            this.Tag = tag;
            this.Text = text;
            this.ImageIndex = imageindex;
            this.SelectedImageIndex = imageindex;
        }

    }
}
