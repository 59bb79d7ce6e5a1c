/*
 * Edits a PromoterBlockWce. The constructor fills cmbType with the operation variants that fit the
 * block's runtime subclass, takes the dialog title from the resource string for that subclass, and
 * preselects the block's current Type. The selection can only be changed while neither pin X nor
 * pin Y is connected. On OK, btnOK_Click writes the chosen Types value back to the block. Layout
 * and help settings are read from the resource set of UIPromoter.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIPromoterWce.
	/// </summary>
	public class UIPromoterWce : UICodeBlockBase
	{
		/// <summary>
		/// Block being edited; set in the constructor and written back in btnOK_Click.
		/// </summary>
		PromoterBlockWce m_block;
		private System.Windows.Forms.Label label4;
		/// <summary>
		/// Item values are PromoterBlockWce.Types members; the text beside each is only what the
		/// user sees.
		/// </summary>
		private RalroVio.Controls.SelectBox cmbType;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Designer-only constructor: no block is attached, so the list stays empty.
		/// </summary>
		public UIPromoterWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		public UIPromoterWce(PromoterBlockWce block , FBDProgram program) : base(block,program)
		{
			m_block = block;
			// Controls are created here, so cmbType must exist before the items below are added.
			InitializeComponent();

			// The subclass checks run in order, and only the first match fills the list and sets
			// the title. A block matching none leaves cmbType empty and keeps the resource title.
			if(block is PLCSketch.MoveBlockWce)
			{
				// Move offers one same-type copy for each of the seven value types, from byte to
				// float.
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_8u_8u,"Byte");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_8s_8s,"Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_16u_16u,"Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_16s_16s,"Short");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_32u_32u,"Unsigned Long");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_32s_32s,"Long");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_F_F,"Float");
				this.Text = App.Resources.GetString("STRING_MOVE");
			}
			else
				if(block is ChangeBlockWce)
			{
				// Sign change lists only the signed widths and float.
				cmbType.AddItem(PromoterBlockWce.Types.CHANGE_8s_8s,"Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.CHANGE_16s_16s,"Short");
				cmbType.AddItem(PromoterBlockWce.Types.CHANGE_32s_32s,"Long");
				cmbType.AddItem(PromoterBlockWce.Types.CHANGE_F_F,"Float");
				this.Text = App.Resources.GetString("STRING_CHANGESIGN");
			}
			else
				if(block is ABSBlockWce)
			{
				// Absolute value lists only signed integers; the float variant ABS_F_F is offered
				// under MathFunctionBlockWce instead.
				cmbType.AddItem(PromoterBlockWce.Types.ABS_8s_8s,"Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.ABS_16s_16s,"Short");
				cmbType.AddItem(PromoterBlockWce.Types.ABS_32s_32s,"Long");
				this.Text = App.Resources.GetString("STRING_ABSVALUE");
			}
			else
				if(block is InvertBlockWce)
			{
				// Invert lists all six integer types and no float.
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_8u_8u,"Byte");
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_8s_8s,"Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_16u_16u,"Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_16s_16s,"Short");
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_32u_32u,"Unsigned Long");
				cmbType.AddItem(PromoterBlockWce.Types.INVERT_32s_32s,"Long");
				this.Text = App.Resources.GetString("STRING_INVERT");
			}
			else
				if(block is PromoBlockWce)
			{
				// Same-width moves between the signed and unsigned forms come first.
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_8s_8u,"Signed Byte -> Byte");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_8u_8s,"Byte -> Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_16s_16u,"Short -> Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_16u_16s,"Unsigned Short -> Short");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_32s_32u,"Long -> Unsigned Long");
				cmbType.AddItem(PromoterBlockWce.Types.MOVE_32u_32s,"Unsigned Long -> Long");

				// Width changes follow: widening, narrowing, and 32-bit to 16-bit across
				// signedness.
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_8u_16u,"Byte -> Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_8s_16s,"Signed Byte -> Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16u_32u,"Unsigned Short -> Unsigned Long");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16s_32s,"Short -> Long");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16s_8s,"Short -> Signed Byte");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16u_8u,"Unsigned Short -> Byte");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32u_16u,"Unsigned Long -> Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32u_16s,"Unsigned Long -> Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32s_16u,"Long -> Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32s_16s,"Long -> Short");

				// Conversions between float and the 16- and 32-bit integers close the list.
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16s_F,"Short -> Float");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_16u_F,"Unsigned Short -> Float");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_F_16s,"Float -> Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_F_16u,"Float -> Unsigned Short");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32s_F,"Long -> Float");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_32u_F,"Unsigned Long -> Float");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_F_32s,"Float -> Long");
				cmbType.AddItem(PromoterBlockWce.Types.PROMOTE_F_32u,"Float -> Unsigned Long");
				this.Text = App.Resources.GetString("STRING_CHANGETYPE");
			}
			else
				if(block is MathFunctionBlockWce)
			{
				// Math functions take float input and give float output only.
				cmbType.AddItem(PromoterBlockWce.Types.ABS_F_F,"Abs(x)");
				cmbType.AddItem(PromoterBlockWce.Types.CEIL_F_F,"Ceil(x)");
				cmbType.AddItem(PromoterBlockWce.Types.FLOOR_F_F,"Floor(x)");
				cmbType.AddItem(PromoterBlockWce.Types.SIN_F_F,"Sin(x)");
				cmbType.AddItem(PromoterBlockWce.Types.COS_F_F,"Cos(x)");
				cmbType.AddItem(PromoterBlockWce.Types.LN_F_F,"Ln(x)");
				cmbType.AddItem(PromoterBlockWce.Types.LOG_F_F,"Log(x)");
				cmbType.AddItem(PromoterBlockWce.Types.SQRT_F_F,"Sqrt(x)");
				cmbType.AddItem(PromoterBlockWce.Types.POWER2_F_F,"x2");
				this.Text = App.Resources.GetString("STRING_MATHFUNCTION");
			}

			RalroVio.Controls.Pin p = m_block.GetPin("X");
			RalroVio.Controls.Pin p2 = m_block.GetPin("Y");
			// Type is locked once either pin has a connection; the combo then shows the current
			// type but cannot be changed.
			this.cmbType.Enabled = !p.Connected && !p2.Connected;
			// Preselects the stored type, so pressing OK without a change writes the same value
			// back.
			this.cmbType.SelectedItem = m_block.Type;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null ) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIPromoter));
			this.label4 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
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
			this.btnOK.TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			// 
			// btnCancel
			// 
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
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
			// label4
			// 
			this.label4.AccessibleDescription = resources.GetString("label4.AccessibleDescription");
			this.label4.AccessibleName = resources.GetString("label4.AccessibleName");
			this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label4.Anchor")));
			this.label4.AutoSize = ((bool)(resources.GetObject("label4.AutoSize")));
			this.label4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label4.Dock")));
			this.label4.Enabled = ((bool)(resources.GetObject("label4.Enabled")));
			this.label4.Font = ((System.Drawing.Font)(resources.GetObject("label4.Font")));
			this.help.SetHelpKeyword(this.label4, resources.GetString("label4.HelpKeyword"));
			this.help.SetHelpNavigator(this.label4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label4.HelpNavigator"))));
			this.help.SetHelpString(this.label4, resources.GetString("label4.HelpString"));
			this.label4.Image = ((System.Drawing.Image)(resources.GetObject("label4.Image")));
			this.label4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.ImageAlign")));
			this.label4.ImageIndex = ((int)(resources.GetObject("label4.ImageIndex")));
			this.label4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label4.ImeMode")));
			this.label4.Location = ((System.Drawing.Point)(resources.GetObject("label4.Location")));
			this.label4.Name = "label4";
			this.label4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label4.RightToLeft")));
			this.label4.Size = ((System.Drawing.Size)(resources.GetObject("label4.Size")));
			this.label4.TabIndex = ((int)(resources.GetObject("label4.TabIndex")));
			this.label4.Text = resources.GetString("label4.Text");
			this.label4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.TextAlign")));
			this.label4.Visible = ((bool)(resources.GetObject("label4.Visible")));
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			this.tlt.SetToolTip(this.label4, resources.GetString("label4.ToolTip"));
			// 
			// cmbType
			// 
			this.cmbType.AccessibleDescription = resources.GetString("cmbType.AccessibleDescription");
			this.cmbType.AccessibleName = resources.GetString("cmbType.AccessibleName");
			this.cmbType.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbType.Anchor")));
			this.cmbType.AutoScroll = ((bool)(resources.GetObject("cmbType.AutoScroll")));
			this.cmbType.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbType.AutoScrollMargin")));
			this.cmbType.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbType.AutoScrollMinSize")));
			this.cmbType.BackBorderColor = System.Drawing.Color.Black;
			this.cmbType.BackColor = System.Drawing.SystemColors.Window;
			this.cmbType.BackEndColor = System.Drawing.Color.White;
			this.cmbType.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbType.BackgroundImage")));
			this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbType.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbType.Dock")));
			this.cmbType.DrawBorder = true;
			this.cmbType.Enabled = ((bool)(resources.GetObject("cmbType.Enabled")));
			this.cmbType.Font = ((System.Drawing.Font)(resources.GetObject("cmbType.Font")));
			this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbType, resources.GetString("cmbType.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbType, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbType.HelpNavigator"))));
			this.help.SetHelpString(this.cmbType, resources.GetString("cmbType.HelpString"));
			this.cmbType.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbType.ImeMode")));
			this.cmbType.Location = ((System.Drawing.Point)(resources.GetObject("cmbType.Location")));
			this.cmbType.MaxItems = 8;
			this.cmbType.Name = "cmbType";
			this.cmbType.Radius = 0;
			this.cmbType.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbType.RightToLeft")));
			this.cmbType.SelectedIndex = -1;
			this.cmbType.SelectedItem = null;
			this.cmbType.Size = ((System.Drawing.Size)(resources.GetObject("cmbType.Size")));
			this.cmbType.TabIndex = ((int)(resources.GetObject("cmbType.TabIndex")));
			this.cmbType.Visible = ((bool)(resources.GetObject("cmbType.Visible")));
			this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
			this.tlt.SetToolTip(this.cmbType, resources.GetString("cmbType.ToolTip"));
			// 
			// UIPromoter
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbType);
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
			this.Name = "UIPromoter";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Writes the selected variant back; the cast expects a Types value, which every item
			// added above is.
			m_block.Type = (PromoterBlockWce.Types)this.cmbType.SelectedItem;
		}
	}
}
