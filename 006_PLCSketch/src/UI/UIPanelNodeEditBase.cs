namespace PLCSketch.UI
{
    using System;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>
    /// Editor of an operator-panel node (used by BaseNode.CreateDialog and the
    /// Clock/Variables editors that extend it): the node's text on the panel display, OK/Cancel.
    /// </summary>
    public class UIPanelNodeEditBase : Form
    {
        protected BaseNode m_node;
        protected Display display;
        protected exButton btnOK;
        protected exButton btnCancel;
        // The page the editors of particular nodes fill, and the panel's picture beside the display.
        protected TabControl tabs;
        protected TabPage tabVariables;
        protected PictureBox pictureBox1;

        public UIPanelNodeEditBase()
        {
            // Laid out for the size its editors (Clock, Variables) give the form.
            ClientSize = new System.Drawing.Size(662, 605);
            display = new Display();
            tabs = new TabControl();
            tabVariables = new TabPage("Variabili");
            pictureBox1 = new PictureBox();
            tabs.TabPages.Add(tabVariables);
            tabs.SetBounds(8, 120, ClientSize.Width - 16, ClientSize.Height - 160);
            tabs.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            // The page has its size before the editors anchor their controls on it.
            tabVariables.Size = tabs.DisplayRectangle.Size;
            pictureBox1.Visible = false;
            btnOK = new exButton();
            btnCancel = new exButton();
            display.Location = new System.Drawing.Point(8, 8);
            btnOK.Text = "OK";
            btnCancel.Text = "Cancel";
            btnOK.Anchor = btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnOK.Location = new System.Drawing.Point(ClientSize.Width - 170, ClientSize.Height - 32);
            btnCancel.Location = new System.Drawing.Point(ClientSize.Width - 85, ClientSize.Height - 32);
            Controls.AddRange(new Control[] { display, pictureBox1, tabs, btnOK, btnCancel });
            CancelButton = btnCancel;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
        }

        public UIPanelNodeEditBase(BaseNode node, Project project) : this()
        {
            m_node = node;
            Init();
            btnOK.Click += delegate { Save(); DialogResult = DialogResult.OK; };
        }

        /// <summary>Shows the node's text on the display.</summary>
        protected void Init()
        {
            Text = m_node.String;
            display.Text = m_node.String;
        }

        /// <summary>Takes the display's text back into the node.</summary>
        protected void Save()
        {
            m_node.String = display.Text;
        }
    }
}
