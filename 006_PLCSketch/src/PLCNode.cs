/*
 * Builds the tree entry for a PLC: a label with its hex code and name, an icon picked from the
 * PLC's concrete type and flags, a CPU tooltip, and one child ProgramsNode holding a ProgramNode
 * per program. The first constructor asks the PLC for its programs, while the second takes the
 * list from the caller.
 */
using System.Windows.Forms;
using System.Collections;

namespace PLCSketch
{
    public class PLCNode : TreeNode
    {
        /// <summary>
        /// Hides the inherited TreeNode.Tag, so code holding this node as a plain TreeNode reads
        /// the base Tag, which neither constructor sets.
        /// </summary>
        public PLC Tag;
        public ProgramsNode ProgramsNode;
        public int RunModeImage;
        public int PauseModeImage;
        public int NoDebugModeImage;

        public PLCNode(PLC tag)
        {
            this.Tag = tag;
            // Run and pause images are fixed; only the no-debug image follows the PLC type, as set
            // below.
            this.RunModeImage = (int)ImageIndexes.PLCRUN;
            this.PauseModeImage = (int)ImageIndexes.PLCPAUSE;
            this.NoDebugModeImage = (int)ImageIndexes.PLCNODEBUG;
            // Formats Code as at least two lowercase hex digits, so a Code of 26 gives "(1aH) "
            // before the name.
            this.Text = string.Format("({0:x2}H) ", tag.Code) + tag.Name;

            // The first matching branch wins. The specific panel and controller types are checked
            // first. DDCCompact is then tested as solo board, slave and expandable, in that order,
            // and otherwise gets the stand-alone icon. Only PLCs of none of these types reach the
            // Master flag.
            if (tag is PLC_GPANEL)
                this.ImageIndex = (int)ImageIndexes.GPANEL;
            else if (tag is DDCCincoze)
                this.ImageIndex = (int)ImageIndexes.NSTOUCH;
            else if (tag is DDCWceBeckhoff)
                this.ImageIndex = (int)ImageIndexes.WCEBECKHOFF;
            else if (tag is StandAlonePLC)
                this.ImageIndex = (int)ImageIndexes.STANDALONEPLC;
            else
                if (tag is DDCCompact && (tag as DDCCompact).IsSoloBoard)
                this.ImageIndex = (int)ImageIndexes.COMPACT_SOLOSLAVE;
            else if (tag is DDCCompact && (tag as DDCCompact).IsSlave())
                this.ImageIndex = (int)ImageIndexes.COMPACTSLAVE;
            else if (tag is DDCCompact && (tag as DDCCompact).Expandable)
                this.ImageIndex = (int)ImageIndexes.COMPACTMASTER;
            else if (tag is DDCCompact)
                this.ImageIndex = (int)ImageIndexes.STANDALONEPLC;
            else if (tag.Master)
                this.ImageIndex = (int)ImageIndexes.PLCMASTER;
            else
                this.ImageIndex = (int)ImageIndexes.PLC;

            // Replaces the PLCNODEBUG image set above with the type icon, so the no-debug image
            // matches the normal one.
            this.NoDebugModeImage = this.ImageIndex;
            this.SelectedImageIndex = this.ImageIndex;

            this.ToolTipText = tag.GetCPUDescription();
            
            ArrayList programs = tag.GetAllPrograms();

            this.ProgramsNode = new ProgramsNode();
            
            // Each element is cast to Program, so any other element type throws
            // InvalidCastException.
            foreach (Program p in programs)
            {
                this.ProgramsNode.Nodes.Add(new ProgramNode(p));
            }
            
            this.Nodes.Add(this.ProgramsNode);
        }

        /// <summary>
        /// Uses the same label and icon logic, but the programs come from the caller; RunModeImage
        /// and PauseModeImage keep their default of 0 here.
        /// </summary>
        public PLCNode(PLC tag, ArrayList programs)
        {
            this.Tag = tag;
            this.Text = string.Format("({0:x2}H) ",tag.Code)+ tag.Name;
            
            if (tag is PLC_GPANEL)
                this.ImageIndex = (int)ImageIndexes.GPANEL;
            else if (tag is DDCCincoze)
                this.ImageIndex = (int)ImageIndexes.NSTOUCH;
            else if (tag is DDCWceBeckhoff)
                this.ImageIndex = (int)ImageIndexes.WCEBECKHOFF;
            else if (tag is StandAlonePLC)
                this.ImageIndex = (int)ImageIndexes.STANDALONEPLC;
            else
                if (tag is DDCCompact && (tag as DDCCompact).IsSoloBoard)
                this.ImageIndex = (int)ImageIndexes.COMPACT_SOLOSLAVE;
            
            else if (tag is DDCCompact && (tag as DDCCompact).IsSlave())
                this.ImageIndex = (int)ImageIndexes.COMPACTSLAVE;
            else if (tag is DDCCompact && (tag as DDCCompact).Expandable)
                this.ImageIndex = (int)ImageIndexes.COMPACTMASTER;
            else if (tag is DDCCompact)
                this.ImageIndex = (int)ImageIndexes.STANDALONEPLC;
            else if (tag.Master)
                this.ImageIndex = (int)ImageIndexes.PLCMASTER;
            else
                this.ImageIndex = (int)ImageIndexes.PLC;
            this.NoDebugModeImage = this.ImageIndex;
            this.SelectedImageIndex = this.ImageIndex;

            this.ToolTipText = tag.GetCPUDescription();

            this.ProgramsNode = new ProgramsNode();
            
            foreach (Program p in programs)
            {
                this.ProgramsNode.Nodes.Add(new ProgramNode(p));
            }
            
            this.Nodes.Add(this.ProgramsNode);
        }
    }
}
