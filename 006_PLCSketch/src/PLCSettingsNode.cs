/*
 * Tree node for a PLC's settings object, labelled with a localized resource string and the
 * settings icon; its typed Tag hides TreeNode.Tag.
 */
using System.Windows.Forms;

namespace PLCSketch
{
    public class PLCSettingsNode : TreeNode
    {
        public PLCSettings Tag;

        public PLCSettingsNode(PLCSettings tag)
        {
            this.Tag = tag;
            this.Text = App.Resources.GetString("STRING_PRJEXPLORER_PLCSETTINGS");
            this.ImageIndex = (int)ImageIndexes.PLG_SETTINGS;
            this.SelectedImageIndex = this.ImageIndex;
        }
    }
}
