/*
 * Lets the user edit a logic gate block: which operation it performs, whether inputs A and B and
 * output Y are negated, and how its output behaves. The constructor fills both pick lists, copies
 * the block's current values into the controls, and for not-bit and move-bit variants hides the
 * operation and negation controls and moves the output choice up into their place. In this class
 * the block's pins and gate settings are written back only by the OK click handler.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UILogicGate : UICodeBlockBase
	{

		#region Constructors and Destructor ///////////////////////////////////

		public UILogicGate()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UILogicGate(LogicGateBlock block, 
			FBDProgram program) : 
			base(block, program)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Kept so the paint and OK handlers can test the block's concrete type and write
			// settings back to it.
			m_block = block;
			this.cmbOperation.AddItem(LogicGateBlock.GateTypes.AND, "AND");
			this.cmbOperation.AddItem(LogicGateBlock.GateTypes.OR, "OR");
			this.cmbOperation.AddItem(LogicGateBlock.GateTypes.XOR, "XOR");
			this.cmbOutput.AddItem(LogicGateBlock.OutputTypes.NORMAL, App.Resources.GetString("STRING_LOGICGATE_OUTNORMAL"));
			this.cmbOutput.AddItem(LogicGateBlock.OutputTypes.ONLYSET, App.Resources.GetString("STRING_LOGICGATE_ONLYSET"));
			this.cmbOutput.AddItem(LogicGateBlock.OutputTypes.ONLYRESET, App.Resources.GetString("STRING_LOGICGATE_ONLYRESET"));
			// Items are added before the selection is set, so the block's current output type
			// matches one of them.
			this.cmbOutput.SelectedItem = m_block.OutputType;

			if(block is NotBitBlock || block is NotBitBlockStandAlone || block is NotBitBlockDDCc) //#33
			{
				this.chk1.Visible = false;
				this.lblOperation.Visible = false;
				this.chk2.Visible = false;
				this.cmbOperation.Visible = false;
				this.chk3.Visible = false;
				this.lblNegate.Visible = false;
				// Not variants always negate Y: with chk3 hidden and forced on, the OK handler
				// sets pin Y to NEGATIVE. The move branch below forces it off, so Y becomes
				// NORMAL.
				this.chk3.Checked = true;
				this.Height = 190;
				// The output label and pick list take over the hidden operation row's position,
				// and the height shrinks to 190 to drop the freed space.
				this.cmbOutput.Location = this.cmbOperation.Location;
				this.lblOutput.Location = this.lblOperation.Location;
			}
			else if(block is MoveBitBlock || block is MoveBitBlockStandAlone || block is MoveBitBlockDDCc) //#33
			{
				this.Text = App.Resources.GetString("STRING_MOVE");
				this.chk1.Visible = false;
				this.lblOperation.Visible = false;
				this.chk2.Visible = false;
				this.cmbOperation.Visible = false;
				this.chk3.Visible = false;
				this.chk3.Checked = false;
				this.lblNegate.Visible = false;
				this.cmbOutput.Location = this.cmbOperation.Location;
				this.lblOutput.Location = this.lblOperation.Location;
				this.Height = 190;
			}
			else
			{
				// A checked box mirrors a NEGATIVE pin shape; any other shape leaves it clear.
				chk1.Checked = m_block.GetPin("A").Shape == Pin.PinType.NEGATIVE;
				chk2.Checked = m_block.GetPin("B").Shape == Pin.PinType.NEGATIVE;
				chk3.Checked = m_block.GetPin("Y").Shape == Pin.PinType.NEGATIVE;
				cmbOperation.SelectedItem = m_block.GateType;
			}
			this.Paint+=new PaintEventHandler(UILogicGate_Paint);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion ////////////////////////////////////////////////////////////

		#region Private members ///////////////////////////////////////////////

		private LogicGateBlock m_block;
		private SelectBox cmbOperation;
		private Checker chk2;
		private Checker chk1;
		private Checker chk3;
		private System.Windows.Forms.Label lblOperation;
		private System.Windows.Forms.Label lblNegate;
		private SelectBox cmbOutput;
		private System.Windows.Forms.Label lblOutput;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UILogicGate));
			this.cmbOperation = new RalroVio.Controls.SelectBox();
			this.lblOperation = new System.Windows.Forms.Label();
			this.lblNegate = new System.Windows.Forms.Label();
			this.chk2 = new RalroVio.Controls.Checker();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chk3 = new RalroVio.Controls.Checker();
			this.lblOutput = new System.Windows.Forms.Label();
			this.cmbOutput = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.txtName.Name = "txtName";
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			// 
			// txtRemark
			// 
			this.txtRemark.Name = "txtRemark";
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			// 
			// btnOK
			// 
			this.btnOK.Name = "btnOK";
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			this.btnOK.TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Name = "btnCancel";
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			this.btnCancel.TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			// 
			// chkShowRemark
			// 
			this.chkShowRemark.Name = "chkShowRemark";
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.Name = "btnSetpoints";
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			// 
			// cmbOperation
			// 
			this.cmbOperation.AccessibleDescription = resources.GetString("cmbOperation.AccessibleDescription");
			this.cmbOperation.AccessibleName = resources.GetString("cmbOperation.AccessibleName");
			this.cmbOperation.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbOperation.Anchor")));
			this.cmbOperation.AutoScroll = ((bool)(resources.GetObject("cmbOperation.AutoScroll")));
			this.cmbOperation.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbOperation.AutoScrollMargin")));
			this.cmbOperation.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbOperation.AutoScrollMinSize")));
			this.cmbOperation.BackBorderColor = System.Drawing.Color.Black;
			this.cmbOperation.BackColor = System.Drawing.SystemColors.Window;
			this.cmbOperation.BackEndColor = System.Drawing.Color.White;
			this.cmbOperation.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbOperation.BackgroundImage")));
			this.cmbOperation.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbOperation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOperation.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOperation.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbOperation.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbOperation.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbOperation.Dock")));
			this.cmbOperation.DrawBorder = true;
			this.cmbOperation.Enabled = ((bool)(resources.GetObject("cmbOperation.Enabled")));
			this.cmbOperation.Font = ((System.Drawing.Font)(resources.GetObject("cmbOperation.Font")));
			this.cmbOperation.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbOperation, resources.GetString("cmbOperation.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbOperation, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbOperation.HelpNavigator"))));
			this.help.SetHelpString(this.cmbOperation, resources.GetString("cmbOperation.HelpString"));
			this.cmbOperation.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbOperation.ImeMode")));
			this.cmbOperation.Location = ((System.Drawing.Point)(resources.GetObject("cmbOperation.Location")));
			this.cmbOperation.MaxItems = 8;
			this.cmbOperation.Name = "cmbOperation";
			this.cmbOperation.Radius = 0;
			this.cmbOperation.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbOperation.RightToLeft")));
			this.cmbOperation.SelectedIndex = -1;
			this.cmbOperation.SelectedItem = null;
			this.help.SetShowHelp(this.cmbOperation, ((bool)(resources.GetObject("cmbOperation.ShowHelp"))));
			this.cmbOperation.Size = ((System.Drawing.Size)(resources.GetObject("cmbOperation.Size")));
			this.cmbOperation.TabIndex = ((int)(resources.GetObject("cmbOperation.TabIndex")));
			this.tlt.SetToolTip(this.cmbOperation, resources.GetString("cmbOperation.ToolTip"));
			this.cmbOperation.Visible = ((bool)(resources.GetObject("cmbOperation.Visible")));
			// 
			// lblOperation
			// 
			this.lblOperation.AccessibleDescription = resources.GetString("lblOperation.AccessibleDescription");
			this.lblOperation.AccessibleName = resources.GetString("lblOperation.AccessibleName");
			this.lblOperation.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblOperation.Anchor")));
			this.lblOperation.AutoSize = ((bool)(resources.GetObject("lblOperation.AutoSize")));
			this.lblOperation.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblOperation.Dock")));
			this.lblOperation.Enabled = ((bool)(resources.GetObject("lblOperation.Enabled")));
			this.lblOperation.Font = ((System.Drawing.Font)(resources.GetObject("lblOperation.Font")));
			this.help.SetHelpKeyword(this.lblOperation, resources.GetString("lblOperation.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblOperation, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblOperation.HelpNavigator"))));
			this.help.SetHelpString(this.lblOperation, resources.GetString("lblOperation.HelpString"));
			this.lblOperation.Image = ((System.Drawing.Image)(resources.GetObject("lblOperation.Image")));
			this.lblOperation.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblOperation.ImageAlign")));
			this.lblOperation.ImageIndex = ((int)(resources.GetObject("lblOperation.ImageIndex")));
			this.lblOperation.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblOperation.ImeMode")));
			this.lblOperation.Location = ((System.Drawing.Point)(resources.GetObject("lblOperation.Location")));
			this.lblOperation.Name = "lblOperation";
			this.lblOperation.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblOperation.RightToLeft")));
			this.help.SetShowHelp(this.lblOperation, ((bool)(resources.GetObject("lblOperation.ShowHelp"))));
			this.lblOperation.Size = ((System.Drawing.Size)(resources.GetObject("lblOperation.Size")));
			this.lblOperation.TabIndex = ((int)(resources.GetObject("lblOperation.TabIndex")));
			this.lblOperation.Text = resources.GetString("lblOperation.Text");
			this.lblOperation.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblOperation.TextAlign")));
			this.tlt.SetToolTip(this.lblOperation, resources.GetString("lblOperation.ToolTip"));
			this.lblOperation.Visible = ((bool)(resources.GetObject("lblOperation.Visible")));
			// 
			// lblNegate
			// 
			this.lblNegate.AccessibleDescription = resources.GetString("lblNegate.AccessibleDescription");
			this.lblNegate.AccessibleName = resources.GetString("lblNegate.AccessibleName");
			this.lblNegate.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblNegate.Anchor")));
			this.lblNegate.AutoSize = ((bool)(resources.GetObject("lblNegate.AutoSize")));
			this.lblNegate.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblNegate.Dock")));
			this.lblNegate.Enabled = ((bool)(resources.GetObject("lblNegate.Enabled")));
			this.lblNegate.Font = ((System.Drawing.Font)(resources.GetObject("lblNegate.Font")));
			this.help.SetHelpKeyword(this.lblNegate, resources.GetString("lblNegate.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblNegate, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblNegate.HelpNavigator"))));
			this.help.SetHelpString(this.lblNegate, resources.GetString("lblNegate.HelpString"));
			this.lblNegate.Image = ((System.Drawing.Image)(resources.GetObject("lblNegate.Image")));
			this.lblNegate.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblNegate.ImageAlign")));
			this.lblNegate.ImageIndex = ((int)(resources.GetObject("lblNegate.ImageIndex")));
			this.lblNegate.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblNegate.ImeMode")));
			this.lblNegate.Location = ((System.Drawing.Point)(resources.GetObject("lblNegate.Location")));
			this.lblNegate.Name = "lblNegate";
			this.lblNegate.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblNegate.RightToLeft")));
			this.help.SetShowHelp(this.lblNegate, ((bool)(resources.GetObject("lblNegate.ShowHelp"))));
			this.lblNegate.Size = ((System.Drawing.Size)(resources.GetObject("lblNegate.Size")));
			this.lblNegate.TabIndex = ((int)(resources.GetObject("lblNegate.TabIndex")));
			this.lblNegate.Text = resources.GetString("lblNegate.Text");
			this.lblNegate.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblNegate.TextAlign")));
			this.tlt.SetToolTip(this.lblNegate, resources.GetString("lblNegate.ToolTip"));
			this.lblNegate.Visible = ((bool)(resources.GetObject("lblNegate.Visible")));
			// 
			// chk2
			// 
			this.chk2.AccessibleDescription = resources.GetString("chk2.AccessibleDescription");
			this.chk2.AccessibleName = resources.GetString("chk2.AccessibleName");
			this.chk2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk2.Anchor")));
			this.chk2.AutoScroll = ((bool)(resources.GetObject("chk2.AutoScroll")));
			this.chk2.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk2.AutoScrollMargin")));
			this.chk2.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk2.AutoScrollMinSize")));
			this.chk2.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk2.BackgroundImage")));
			this.chk2.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
			this.chk2.Caption = "Nega ingresso B";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk2.Dock")));
			this.chk2.Enabled = ((bool)(resources.GetObject("chk2.Enabled")));
			this.chk2.Font = ((System.Drawing.Font)(resources.GetObject("chk2.Font")));
			this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chk2, resources.GetString("chk2.HelpKeyword"));
			this.help.SetHelpNavigator(this.chk2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk2.HelpNavigator"))));
			this.help.SetHelpString(this.chk2, resources.GetString("chk2.HelpString"));
			this.chk2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk2.ImeMode")));
			this.chk2.Location = ((System.Drawing.Point)(resources.GetObject("chk2.Location")));
			this.chk2.Name = "chk2";
			this.chk2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk2.RightToLeft")));
			this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
			this.chk2.Size = ((System.Drawing.Size)(resources.GetObject("chk2.Size")));
			this.chk2.TabIndex = ((int)(resources.GetObject("chk2.TabIndex")));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chk2, resources.GetString("chk2.ToolTip"));
			this.chk2.Visible = ((bool)(resources.GetObject("chk2.Visible")));
			// 
			// chk1
			// 
			this.chk1.AccessibleDescription = resources.GetString("chk1.AccessibleDescription");
			this.chk1.AccessibleName = resources.GetString("chk1.AccessibleName");
			this.chk1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk1.Anchor")));
			this.chk1.AutoScroll = ((bool)(resources.GetObject("chk1.AutoScroll")));
			this.chk1.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk1.AutoScrollMargin")));
			this.chk1.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk1.AutoScrollMinSize")));
			this.chk1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk1.BackgroundImage")));
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
			this.chk1.Caption = "Nega Ingresso A";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk1.Dock")));
			this.chk1.Enabled = ((bool)(resources.GetObject("chk1.Enabled")));
			this.chk1.Font = ((System.Drawing.Font)(resources.GetObject("chk1.Font")));
			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chk1, resources.GetString("chk1.HelpKeyword"));
			this.help.SetHelpNavigator(this.chk1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk1.HelpNavigator"))));
			this.help.SetHelpString(this.chk1, resources.GetString("chk1.HelpString"));
			this.chk1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk1.ImeMode")));
			this.chk1.Location = ((System.Drawing.Point)(resources.GetObject("chk1.Location")));
			this.chk1.Name = "chk1";
			this.chk1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk1.RightToLeft")));
			this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.Size = ((System.Drawing.Size)(resources.GetObject("chk1.Size")));
			this.chk1.TabIndex = ((int)(resources.GetObject("chk1.TabIndex")));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chk1, resources.GetString("chk1.ToolTip"));
			this.chk1.Visible = ((bool)(resources.GetObject("chk1.Visible")));
			// 
			// chk3
			// 
			this.chk3.AccessibleDescription = resources.GetString("chk3.AccessibleDescription");
			this.chk3.AccessibleName = resources.GetString("chk3.AccessibleName");
			this.chk3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk3.Anchor")));
			this.chk3.AutoScroll = ((bool)(resources.GetObject("chk3.AutoScroll")));
			this.chk3.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk3.AutoScrollMargin")));
			this.chk3.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk3.AutoScrollMinSize")));
			this.chk3.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk3.BackgroundImage")));
			this.chk3.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
			this.chk3.Caption = "Nega uscita Y";
			this.chk3.Checked = false;
			this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk3.Dock")));
			this.chk3.Enabled = ((bool)(resources.GetObject("chk3.Enabled")));
			this.chk3.Font = ((System.Drawing.Font)(resources.GetObject("chk3.Font")));
			this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chk3, resources.GetString("chk3.HelpKeyword"));
			this.help.SetHelpNavigator(this.chk3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk3.HelpNavigator"))));
			this.help.SetHelpString(this.chk3, resources.GetString("chk3.HelpString"));
			this.chk3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk3.ImeMode")));
			this.chk3.Location = ((System.Drawing.Point)(resources.GetObject("chk3.Location")));
			this.chk3.Name = "chk3";
			this.chk3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk3.RightToLeft")));
			this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
			this.chk3.Size = ((System.Drawing.Size)(resources.GetObject("chk3.Size")));
			this.chk3.TabIndex = ((int)(resources.GetObject("chk3.TabIndex")));
			this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chk3, resources.GetString("chk3.ToolTip"));
			this.chk3.Visible = ((bool)(resources.GetObject("chk3.Visible")));
			// 
			// lblOutput
			// 
			this.lblOutput.AccessibleDescription = resources.GetString("lblOutput.AccessibleDescription");
			this.lblOutput.AccessibleName = resources.GetString("lblOutput.AccessibleName");
			this.lblOutput.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblOutput.Anchor")));
			this.lblOutput.AutoSize = ((bool)(resources.GetObject("lblOutput.AutoSize")));
			this.lblOutput.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblOutput.Dock")));
			this.lblOutput.Enabled = ((bool)(resources.GetObject("lblOutput.Enabled")));
			this.lblOutput.Font = ((System.Drawing.Font)(resources.GetObject("lblOutput.Font")));
			this.help.SetHelpKeyword(this.lblOutput, resources.GetString("lblOutput.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblOutput, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblOutput.HelpNavigator"))));
			this.help.SetHelpString(this.lblOutput, resources.GetString("lblOutput.HelpString"));
			this.lblOutput.Image = ((System.Drawing.Image)(resources.GetObject("lblOutput.Image")));
			this.lblOutput.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblOutput.ImageAlign")));
			this.lblOutput.ImageIndex = ((int)(resources.GetObject("lblOutput.ImageIndex")));
			this.lblOutput.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblOutput.ImeMode")));
			this.lblOutput.Location = ((System.Drawing.Point)(resources.GetObject("lblOutput.Location")));
			this.lblOutput.Name = "lblOutput";
			this.lblOutput.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblOutput.RightToLeft")));
			this.help.SetShowHelp(this.lblOutput, ((bool)(resources.GetObject("lblOutput.ShowHelp"))));
			this.lblOutput.Size = ((System.Drawing.Size)(resources.GetObject("lblOutput.Size")));
			this.lblOutput.TabIndex = ((int)(resources.GetObject("lblOutput.TabIndex")));
			this.lblOutput.Text = resources.GetString("lblOutput.Text");
			this.lblOutput.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblOutput.TextAlign")));
			this.tlt.SetToolTip(this.lblOutput, resources.GetString("lblOutput.ToolTip"));
			this.lblOutput.Visible = ((bool)(resources.GetObject("lblOutput.Visible")));
			// 
			// cmbOutput
			// 
			this.cmbOutput.AccessibleDescription = resources.GetString("cmbOutput.AccessibleDescription");
			this.cmbOutput.AccessibleName = resources.GetString("cmbOutput.AccessibleName");
			this.cmbOutput.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbOutput.Anchor")));
			this.cmbOutput.AutoScroll = ((bool)(resources.GetObject("cmbOutput.AutoScroll")));
			this.cmbOutput.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbOutput.AutoScrollMargin")));
			this.cmbOutput.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbOutput.AutoScrollMinSize")));
			this.cmbOutput.BackBorderColor = System.Drawing.Color.Black;
			this.cmbOutput.BackColor = System.Drawing.SystemColors.Window;
			this.cmbOutput.BackEndColor = System.Drawing.Color.White;
			this.cmbOutput.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbOutput.BackgroundImage")));
			this.cmbOutput.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbOutput.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOutput.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOutput.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbOutput.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbOutput.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbOutput.Dock")));
			this.cmbOutput.DrawBorder = true;
			this.cmbOutput.Enabled = ((bool)(resources.GetObject("cmbOutput.Enabled")));
			this.cmbOutput.Font = ((System.Drawing.Font)(resources.GetObject("cmbOutput.Font")));
			this.cmbOutput.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbOutput, resources.GetString("cmbOutput.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbOutput, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbOutput.HelpNavigator"))));
			this.help.SetHelpString(this.cmbOutput, resources.GetString("cmbOutput.HelpString"));
			this.cmbOutput.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbOutput.ImeMode")));
			this.cmbOutput.Location = ((System.Drawing.Point)(resources.GetObject("cmbOutput.Location")));
			this.cmbOutput.MaxItems = 8;
			this.cmbOutput.Name = "cmbOutput";
			this.cmbOutput.Radius = 0;
			this.cmbOutput.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbOutput.RightToLeft")));
			this.cmbOutput.SelectedIndex = -1;
			this.cmbOutput.SelectedItem = null;
			this.help.SetShowHelp(this.cmbOutput, ((bool)(resources.GetObject("cmbOutput.ShowHelp"))));
			this.cmbOutput.Size = ((System.Drawing.Size)(resources.GetObject("cmbOutput.Size")));
			this.cmbOutput.TabIndex = ((int)(resources.GetObject("cmbOutput.TabIndex")));
			this.tlt.SetToolTip(this.cmbOutput, resources.GetString("cmbOutput.ToolTip"));
			this.cmbOutput.Visible = ((bool)(resources.GetObject("cmbOutput.Visible")));
			// 
			// UILogicGate
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.lblOutput);
			this.Controls.Add(this.cmbOutput);
			this.Controls.Add(this.chk3);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.lblNegate);
			this.Controls.Add(this.lblOperation);
			this.Controls.Add(this.cmbOperation);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UILogicGate";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbOperation, 0);
			this.Controls.SetChildIndex(this.lblOperation, 0);
			this.Controls.SetChildIndex(this.lblNegate, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.chk3, 0);
			this.Controls.SetChildIndex(this.cmbOutput, 0);
			this.Controls.SetChildIndex(this.lblOutput, 0);
			this.ResumeLayout(false);

		}
		#endregion ////////////////////////////////////////////////////////////

		#region Event handlers ////////////////////////////////////////////////

		private void UILogicGate_Paint(object sender, PaintEventArgs e)
		{
			Rectangle rect;

			// For the plain and stand-alone not and move variants the handler returns before
			// drawing. Every other block, DDCc variants included, gets a frame in the pick list's
			// border colour running from 5 px above chk3's top to 4 px below chk2's bottom; for
			// example, chk3.Top 100 and chk2.Bottom 160 give y 95 and height 69.
			if(m_block is MoveBitBlock || //#33
				m_block is NotBitBlock ||
				m_block is MoveBitBlockStandAlone ||
				m_block is NotBitBlockStandAlone)
			{
				rect = new Rectangle(this.cmbOperation.Left, this.chk3.Top - 5, this.cmbOperation.Width, this.chk3.Bottom - this.chk3.Top + 9);
				return;
			}
			else
			{
				rect = new Rectangle(this.cmbOperation.Left, this.chk3.Top - 5, this.cmbOperation.Width, this.chk2.Bottom - this.chk3.Top + 9);
			}
			using(Pen p = new Pen(this.cmbOperation.BorderColor))
			{
				e.Graphics.DrawRectangle(p, rect);
			}
		}
		
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Only full gates write A and B negation and the gate type. The not and move variants,
			// DDCc ones included, leave those pins and the gate type untouched.
			if(!(m_block is MoveBitBlock) && //#33
				!(m_block is NotBitBlock) &&
				!(m_block is NotBitBlockStandAlone) &&
				!(m_block is NotBitBlockDDCc) &&
				!(m_block is MoveBitBlockStandAlone) &&
				!(m_block is MoveBitBlockDDCc))
			{
				if(chk1.Checked)
				{
				m_block.GetPin("A").Shape = Pin.PinType.NEGATIVE;
				}
				else
				{
					m_block.GetPin("A").Shape = Pin.PinType.NORMAL;
				}
				if(chk2.Checked)
				{
					m_block.GetPin("B").Shape = Pin.PinType.NEGATIVE;
				}
				else
				{
					m_block.GetPin("B").Shape = Pin.PinType.NORMAL;
				}
				m_block.GateType = (LogicGateBlock.GateTypes)cmbOperation.SelectedItem;
			}
			// Output type and Y negation are written for every kind of block.
			m_block.OutputType = (LogicGateBlock.OutputTypes)cmbOutput.SelectedItem;
			if(chk3.Checked)
			{
				m_block.GetPin("Y").Shape = Pin.PinType.NEGATIVE;
			}
			else
			{
				m_block.GetPin("Y").Shape = Pin.PinType.NORMAL;
			}
		}
		#endregion ////////////////////////////////////////////////////////////

	}
}
