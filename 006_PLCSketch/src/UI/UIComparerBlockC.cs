/*
 * Edits a comparer block: the data type its inputs compare and whether its enable input is used.
 * The constructor fills cmbType with four pin types and sets the check box from m_block.Enable. It
 * locks each control while the pins it governs are connected, then selects the block's current
 * type. A paint handler frames the check box row, and pressing OK writes both settings back to the
 * block.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI {
	#region UIComparerC
    public class UIComparerBlockC : UICodeBlockBase
    {
        #region File

        /// <summary>
        /// Block under edit; read in the constructor, written in btnOK_Click.
        /// </summary>
        private ComparerBlockc m_block;

        private Label label2;
        private RalroVio.Controls.Checker chk2;
        private Label label1;
        private RalroVio.Controls.SelectBox cmbType;
        private System.ComponentModel.IContainer components;

        #endregion

        #region Construction

        /// <summary>
        /// Builds the controls only; no block is bound and the type list stays empty.
        /// </summary>
        public UIComparerBlockC()
        {
            InitializeComponent();
        }

        public UIComparerBlockC(ComparerBlockc block, PLCSketch.FBDProgram program)
            : base(block, program)
        {
            m_block = block;

			InitializeComponent();

            // Each entry's key is the Pin.Types value and its text comes from Pin.TypeStrings,
            // indexed by that value's integer.
            this.cmbType.AddItem(RalroVio.Controls.Pin.Types.INT, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.INT]);
            this.cmbType.AddItem(RalroVio.Controls.Pin.Types.FLOAT, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.FLOAT]);
            this.cmbType.AddItem(RalroVio.Controls.Pin.Types.DINT, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.DINT]);
            this.cmbType.AddItem(RalroVio.Controls.Pin.Types.UINT, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.UINT]);

            this.Paint += new PaintEventHandler(UILogicGate_Paint);

            this.chk2.Checked = m_block.Enable;

            // The first two pins are taken by position and the enable pin by name E.
            RalroVio.Controls.Pin pinA = (RalroVio.Controls.Pin)m_block.Pins[0];
            RalroVio.Controls.Pin pinB = (RalroVio.Controls.Pin)m_block.Pins[1];
            RalroVio.Controls.Pin pinE = m_block.GetPin("E");

            this.chk2.Enabled = !pinE.Connected;

            // The type locks as soon as either compared input is wired, just as the check box
            // locks when pin E is wired.
            this.cmbType.Enabled = !pinA.Connected && !pinB.Connected;

            // Selected only after the list is filled, so the block's type can be matched to an
            // existing entry.
            this.cmbType.SelectedItem = m_block.Type;
		}

        protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null))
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

        /// <summary>
        /// Frames the check box row across cmbType's width, from 2 pixels above chk2 to 3 below:
        /// with chk2 Top 100 and Bottom 120 the rectangle starts at y 98 with height 25.
        /// </summary>
        private void UILogicGate_Paint(object sender, PaintEventArgs e)
        {
            Rectangle rect = new Rectangle(this.cmbType.Left, this.chk2.Top - 2, this.cmbType.Width, this.chk2.Bottom - this.chk2.Top + 5);

            using (Pen p = new Pen(this.cmbType.BorderColor))
            {
                e.Graphics.DrawRectangle(p, rect);
            }
        }

        /// <summary>
        /// Copies the check box state into Enable and the selected key, a Pin.Types value, into
        /// Type.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.m_block.Enable = this.chk2.Checked;
            this.m_block.Type = (RalroVio.Controls.Pin.Types)this.cmbType.SelectedItem;
        }
    }
	#endregion
}
