/*
 * Menu handlers on the main form that act on the panel selected in the explorer tree. The
 * touch-panel properties handler edits a panel through a dialog and swaps the returned object into
 * the project list and the node's Tag. Copy and paste pass an operator panel through the shared
 * m_copypanel field, so copy must run before paste, and paste does nothing while that field is
 * null.
 */
using System;
using System.Windows.Forms;
using RalroVio;
using RalroVio.Controls;
using PLCSketch.UI;
using SelriVo.Designer;
using SelriVo.IO;
using System.Collections.Generic;
using CalvoRix;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
    {
        void m_mnuPanelTouchProperties_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is PanelTouchTreeNode)
            {
                this.Cursor = Cursors.WaitCursor;
                UIModifyTouchPanel dlg = new UIModifyTouchPanel((OperatorTouchPanel)trwExplorer.SelectedNode.Tag, this.Project);
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    OperatorTouchPanel panel = dlg.Panel;
                    // The dialog hands back its own Panel object, so the old one is found by
                    // reference and replaced at the same index, which keeps the list order the
                    // project sees.
                    OperatorTouchPanel oldpanel = (OperatorTouchPanel)trwExplorer.SelectedNode.Tag;
                    int i = this.Project.TouchPanels.Panels.IndexOf(oldpanel);
                    Project.TouchPanels.Panels.Remove(oldpanel);
                    Project.TouchPanels.Panels.Insert(i, panel);
                    trwExplorer.SelectedNode.Tag = panel;
                    trwExplorer.SelectedNode.Text = string.Format("{0} ({1})", panel.Name, panel.IP);
                }
                this.Cursor = Cursors.Arrow;
            }
        }
        void m_mnuPanelCopy_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is PanelTreeNode)
                m_copypanel = (OperatorPanel)trwExplorer.SelectedNode.Tag;
        }
        void m_mnuPanelPaste_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && (trwExplorer.SelectedNode is PanelTreeNode || trwExplorer.SelectedNode is PanelsNode) && m_copypanel != null)
            {
                // Each paste clones again, so a panel named Main pastes as Copy Main every time.
                OperatorPanel panel = (OperatorPanel)m_copypanel.Clone();
                panel.Name = "Copy " + panel.Name;
                Project.Panels.Add(panel);
                PanelTreeNode node = new PanelTreeNode(panel);
                if (trwExplorer.SelectedNode is PanelsNode)
                    trwExplorer.SelectedNode.Nodes.Add(node);
                else
                    trwExplorer.SelectedNode.Parent.Nodes.Add(node);
            }
        }
    }
}
