/*
 * Tree node for a program. One constructor creates a fresh Program bound to the given PLC and name
 * with a generic icon; the other wraps an existing Program and asks it for its icon.
 */
using System.Windows.Forms;

namespace PLCSketch
{
    public class ProgramNode : TreeNode
    {
        public Program Tag;

        public ProgramNode(PLC plc, string name)
        {
            this.Text = name;
            this.ImageIndex = (int)ImageIndexes.IMAGE;
            this.SelectedImageIndex = this.ImageIndex;

            this.Tag = new Program();
            this.Tag.PLC = plc;
            this.Tag.Name = name;
        }

        public ProgramNode(Program tag)
        {
            this.Tag = tag;
            this.Text = tag.Name;
            this.ImageIndex = tag.GetExplorerImage();
            this.SelectedImageIndex = this.ImageIndex;
        }
    }
}
