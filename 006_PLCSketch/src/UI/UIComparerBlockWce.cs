/*
 * Edits a comparer block in a dialog. The constructor fills a type selector with seven pin types
 * and loads the block's enable flag and type into the checkbox and selector. It also locks any
 * control whose pin is wired. On OK the checkbox state and the chosen type are written back to the
 * block. The parameterless constructor only builds the controls and sets no block.
 */
using System;
using System.Text;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UIComparerBlockWce : UICodeBlockBase
    {
        /// <summary>
        /// The block being edited; assigned by the two-argument constructor before
        /// InitializeComponent runs.
        /// </summary>
        ComparerBlockWce m_block;

        #region MMI

        private System.Windows.Forms.Label label2;
        private Checker chk2;
        private System.Windows.Forms.Label label1;
        private SelectBox cmbType;

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIComparerBlockSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // btnOK
            // 
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Utilizza abilitazione";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // cmbType
            // 
            this.cmbType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType.BackEndColor = System.Drawing.Color.White;
            this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType.DrawBorder = true;
            this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType, "cmbType");
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIComparer";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.ResumeLayout(false);
        }

        #endregion

        public UIComparerBlockWce()
            : base()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The selector items are added before the block's type is assigned to SelectedItem.
        /// </summary>
        public UIComparerBlockWce(ComparerBlockWce block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;
            InitializeComponent();

            // Each item pairs a Pin.Types value with its display string, looked up in
            // Pin.TypeStrings by the enum's integer value.
            cmbType.AddItem(Pin.Types.BIT, Pin.TypeStrings[(int)Pin.Types.BIT]);
            cmbType.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbType.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbType.AddItem(Pin.Types.ANLGC, Pin.TypeStrings[(int)Pin.Types.ANLGC]);
            cmbType.AddItem(Pin.Types.BVCTRL, Pin.TypeStrings[(int)Pin.Types.BVCTRL]);
            cmbType.AddItem(Pin.Types.HC20, Pin.TypeStrings[(int)Pin.Types.HC20]);

            this.Paint += new PaintEventHandler(UILogicGate_Paint);
            chk2.Checked = m_block.Enable;

            // The first two pins and the pin named E decide what stays editable: a connected E pin
            // locks the enable checkbox, and the type can change only while neither of the first
            // two pins is connected.
            Pin p1 = (Pin)m_block.Pins[0];
            Pin p2 = (Pin)m_block.Pins[1];
            Pin en = m_block.GetPin("E");

            chk2.Enabled = !en.Connected;
            cmbType.Enabled = !p1.Connected && !p2.Connected;
            
            cmbType.SelectedItem = m_block.Type;
        }

        #region Private Methods

        /// <summary>
        /// The frame spans the selector horizontally and the checkbox vertically, with 2 pixels
        /// above and 3 below; a checkbox at Top 100 and Bottom 116 gives a rectangle from y 98 with
        /// height 21.
        /// </summary>
        private void UILogicGate_Paint(object sender, PaintEventArgs e)
        {
            Rectangle rc = new Rectangle(cmbType.Left, chk2.Top - 2, cmbType.Width, chk2.Bottom - chk2.Top + 5);
            using (Pen p = new Pen(cmbType.BorderColor))
            {
                e.Graphics.DrawRectangle(p, rc);
            }
        }

        #endregion

        #region Protected overrides

        #endregion

        #region Event Handlers

        /// <summary>
        /// Casting SelectedItem to Pin.Types throws a NullReferenceException if nothing is
        /// selected.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            m_block.Enable = chk2.Checked;
            m_block.Type = (Pin.Types)cmbType.SelectedItem;
        }

        #endregion
    }
}
