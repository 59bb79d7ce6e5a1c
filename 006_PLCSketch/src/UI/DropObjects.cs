namespace PLCSketch.UI
{
    using System.Windows.Forms;

    /// <summary>
    /// Drag-and-drop payload of the HMI tree editor (used by UIModifyHMITree): the
    /// dragged tree node and the HMI node it stands for.
    /// </summary>
    public class dropobject
    {
        public TreeNode TreeNode;

        public dropobject(TreeNode treenode)
        {
            TreeNode = treenode;
        }

        public HMINode Node
        {
            get { return TreeNode == null ? null : TreeNode.Tag as HMINode; }
        }
    }

    /// <summary>
    /// Drag-and-drop payload of the panel-menu editor (used by UIModifyPanelMenu2):
    /// the dragged tree node and the panel node it stands for.
    /// </summary>
    public class dropPanelobject
    {
        public TreeNode TreeNode;

        public dropPanelobject(TreeNode treenode)
        {
            TreeNode = treenode;
        }

        public BaseNode Node
        {
            get { return TreeNode == null ? null : TreeNode.Tag as BaseNode; }
        }
    }
}
