/*
 * Two property dialogs for function blocks, both built on UICodeBlockBase. Each constructor runs
 * InitializeComponent first, fills the selection boxes, and loads the block's current settings and
 * pin states into the controls. The OK handler writes them back onto the block. UIPIDC also draws
 * a frame around its option group and can open a setpoint dialog. UIPromoterC picks which
 * conversion types to offer from the block's runtime class.
 */
#region Designer generated code
namespace PLCSketch.UI {
  using System;
  using System.Drawing;
  using System.Windows.Forms;
  using System.ComponentModel;
  using CalvoRix.IO;
  using RalroVio.Controls;
	using RalroVio;
				
	/// <summary>
	/// PIDC
	/// </summary>
	public class UIPIDC : UICodeBlockBase {
		/// <summary>
		/// Stays null when the parameterless constructor is used, so the handlers below only work
		/// on an instance built with a block.
		/// </summary>
		private PIDBlockC m_block = null;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbXp;
		private RalroVio.Controls.SelectBox cmbEY;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbTloop;
		private RalroVio.Controls.Checker chk5;
		private System.ComponentModel.IContainer components;

		public UIPIDC() {
		  InitializeComponent();
		}
		public UIPIDC(PIDBlockC block, FBDProgram program)
			: base(block, program) {
			m_block = block;
			
			// Must run before AddItem, because the selection boxes are created here.
			InitializeComponent();

			// Keys are bools, so that setting SelectedItem to m_block.EY or m_block.CentralXp
			// picks the matching entry and btnOK_Click can cast it back to bool.
			cmbEY.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_EIY0"));
			cmbEY.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_EIYMIN"));

			cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_XPSIDE"));  
			cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_XPCENTRAL"));  

			int i, maxTime = Math.Max((int)m_block.PLCCycle(), 2);
			
				// Key 0 is shown as 10 ms, and keys 1 to 15 as i*100 ms (key 3 gives "300 ms").
				// The keys are ints, which btnOK_Click narrows to a byte for Loops.
				cmbTloop.AddItem(0, "10 ms");
			for( i =1 ; i <= 15 ; i++ ) {
			  cmbTloop.AddItem(i, String.Format("{0:##0} ms", i * 100));
			}
			// Set only after the items exist, so the stored Loops value can find its entry.
			cmbTloop.SelectedItem = m_block.Loops;
			
			cmbEY.SelectedItem = m_block.EY;
			cmbXp.SelectedItem = m_block.CentralXp;

			Paint += new PaintEventHandler(UIPID_Paint);
			
			// Each checkbox shows whether the pin is visible, and is disabled while the pin is
			// connected so a wired pin cannot be hidden.
			Pin p; 
			p = m_block.GetPin("E");
			chk1.Checked = !p.Hide; 
			chk1.Enabled = !p.Connected; 
			
			p = m_block.GetPin("Xp");
			chk2.Checked = !p.Hide; 
 			chk2.Enabled = !p.Connected; 
			// Inverted: checked means XpChangeNotResetI is false. It is editable only while the
			// external setpoint pin is unchecked, and chk2_PostClick keeps that in step.
			chk5.Checked = !m_block.XpChangeNotResetI; 
			chk5.Enabled = !chk2.Checked;
			p = m_block.GetPin("Y");
			chk2.PostClick += new Checker.PostClickDelegate(chk2_PostClick);
    		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
	 
		protected override void Dispose( bool disposing ) {
		  if( disposing ) {
			if (components != null) {
			  components.Dispose();
			}
		  }
		  base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPIDSA));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chk2 = new RalroVio.Controls.Checker();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbXp = new RalroVio.Controls.SelectBox();
			this.label5 = new System.Windows.Forms.Label();
			this.cmbEY = new RalroVio.Controls.SelectBox();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbTloop = new RalroVio.Controls.SelectBox();
			this.chk5 = new RalroVio.Controls.Checker();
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
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// chk1
			// 
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk1.Caption = "Utilizza Abilitazione (E)";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk1, "chk1");
			this.chk1.Name = "chk1";
			this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk2
			// 
			this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk2.Caption = "Setpoint esterno (Xp)";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk2, "chk2");
			this.chk2.Name = "chk2";
			this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// cmbXp
			// 
			this.cmbXp.BackBorderColor = System.Drawing.Color.Black;
			this.cmbXp.BackColor = System.Drawing.SystemColors.Window;
			this.cmbXp.BackEndColor = System.Drawing.Color.White;
			this.cmbXp.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbXp.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbXp.DrawBorder = true;
			this.cmbXp.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbXp, "cmbXp");
			this.cmbXp.MaxItems = 8;
			this.cmbXp.Name = "cmbXp";
			this.cmbXp.Radius = 0;
			this.cmbXp.SelectedIndex = -1;
			this.cmbXp.SelectedItem = null;
			this.help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			// 
			// cmbEY
			// 
			this.cmbEY.BackBorderColor = System.Drawing.Color.Black;
			this.cmbEY.BackColor = System.Drawing.SystemColors.Window;
			this.cmbEY.BackEndColor = System.Drawing.Color.White;
			this.cmbEY.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbEY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEY.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbEY.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbEY.DrawBorder = true;
			this.cmbEY.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbEY, "cmbEY");
			this.cmbEY.MaxItems = 8;
			this.cmbEY.Name = "cmbEY";
			this.cmbEY.Radius = 0;
			this.cmbEY.SelectedIndex = -1;
			this.cmbEY.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEY, ((bool)(resources.GetObject("cmbEY.ShowHelp"))));
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// cmbTloop
			// 
			this.cmbTloop.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTloop.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTloop.BackEndColor = System.Drawing.Color.White;
			this.cmbTloop.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTloop.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTloop.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbTloop.DrawBorder = true;
			this.cmbTloop.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTloop, "cmbTloop");
			this.cmbTloop.MaxItems = 8;
			this.cmbTloop.Name = "cmbTloop";
			this.cmbTloop.Radius = 0;
			this.cmbTloop.SelectedIndex = -1;
			this.cmbTloop.SelectedItem = null;
			this.help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
			// 
			// chk5
			// 
			this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk5.Caption = "Azzera I al cambio di Xp Interno";
			this.chk5.Checked = false;
			this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk5, "chk5");
			this.chk5.Name = "chk5";
			this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
			this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UIPIDC
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chk5);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbTloop);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.cmbEY);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbXp);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIPIDSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.cmbXp, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.cmbEY, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.cmbTloop, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.chk5, 0);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The frame starts 2 px above chk1 and ends 3 px below chk5, using cmbEY's horizontal
		/// extent. With chk1.Top 40 and chk5.Bottom 120, the rectangle starts at y 38 with height
		/// 85.
		/// </summary>
		void UIPID_Paint(object sender, PaintEventArgs e) {
			Rectangle rc = new Rectangle(
				cmbEY.Left , chk1.Top - 2, cmbEY.Width , chk5.Bottom - chk1.Top + 5  );
        	using (Pen borderPen = new Pen(cmbEY.BorderColor))
        	e.Graphics.DrawRectangle(borderPen, rc);
		}
		/// <summary>
		/// Only E and Xp visibility is written back; the other values are cast from the
		/// selection-box keys set in the constructor.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			m_block.EY = (bool)cmbEY.SelectedItem;
			m_block.CentralXp = (bool)cmbXp.SelectedItem;
			m_block.Loops = (byte)(int)cmbTloop.SelectedItem;
			m_block.XpChangeNotResetI = !chk5.Checked;

			m_block.GetPin("E").Hide = !chk1.Checked;
			m_block.GetPin("Xp").Hide = !chk2.Checked;
		}

		/// <summary>
		/// The setpoint dialog sees the loop time currently selected, not yet saved. If it is
		/// closed without OK, the previous Cycles value is put back; on OK the new value stays on
		/// the block.
		/// </summary>
		private void btnSetpoints_Click(object sender, System.EventArgs e) {
			byte oldCicles = m_block.Cycles;
			m_block.Cycles = (byte)(int)cmbTloop.SelectedItem;

			UISPPIDC uiSP = new UISPPIDC(m_block);
			if (uiSP.ShowDialog(this) != DialogResult.OK) {
			  m_block.Cycles = oldCicles;
			}
		}

		/// <summary>
		/// Keeps chk5 usable only while the Xp pin is not shown.
		/// </summary>
		private void chk2_PostClick(object sender, System.EventArgs e) {
			chk5.Enabled = !chk2.Checked;
		}
	}
				
	/// <summary>
	/// PromoterC
	/// </summary>
	public class UIPromoterC : UICodeBlockBase {
		PromoterBlockC m_block = null;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbType;
		private System.ComponentModel.IContainer components;

		public UIPromoterC() {
		  InitializeComponent();
		}

		public UIPromoterC(PromoterBlockC block, FBDProgram program)
			: base(block, program) {
			m_block = block;
			
			InitializeComponent();
		   
		   // Only the first matching type test fills the list and sets the title. If none matches,
		   // the list stays empty.
		   if( block is MoveBlockC ) {
				cmbType.AddItem(PromoterBlockC.Types.MOVE_8u_8u, "Byte");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_8s_8s, "Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_16u_16u, "Unsigned Short");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_16s_16s, "Short");
				Text = App.Resources.GetString("STRING_MOVE");
		   }
		   else if( block is ChangeBlockC ) {
				cmbType.AddItem(PromoterBlockC.Types.CHANGE_8s_8s, "Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.CHANGE_16s_16s, "Short");
				Text = App.Resources.GetString("STRING_CHANGESIGN");
		   }
		   else if( block is ABSBlockC ) {
				cmbType.AddItem(PromoterBlockC.Types.ABS_8s_8s, "Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.ABS_16s_16s, "Short");
				Text = App.Resources.GetString("STRING_ABSVALUE");
		   }
		   else if( block is InvertBlockC ) {
				cmbType.AddItem(PromoterBlockC.Types.INVERT_8u_8u, "Byte");
				cmbType.AddItem(PromoterBlockC.Types.INVERT_8s_8s, "Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.INVERT_16u_16u, "Unsigned Short");
				cmbType.AddItem(PromoterBlockC.Types.INVERT_16s_16s, "Short");
				Text = App.Resources.GetString("STRING_INVERT");
		   }
		   else if( block is PromoBlockC ) {
				cmbType.AddItem(PromoterBlockC.Types.MOVE_8s_8u, "Signed Byte -> Byte");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_8u_8s, "Byte -> Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_16s_16u, "Short -> Unsigned Short");
				cmbType.AddItem(PromoterBlockC.Types.MOVE_16u_16s, "Unsigned Short -> Short");
				cmbType.AddItem(PromoterBlockC.Types.PROMOTE_8u_16u, "Byte -> Unsigned Short");
				cmbType.AddItem(PromoterBlockC.Types.PROMOTE_8s_16s, "Signed Byte -> Short");
				cmbType.AddItem(PromoterBlockC.Types.PROMOTE_16s_8s, "Short -> Signed Byte");
				cmbType.AddItem(PromoterBlockC.Types.PROMOTE_16u_8u, "Unsigned Short -> Byte");
				Text = App.Resources.GetString("STRING_CHANGETYPE");
		   }

			// The data type can be changed only while neither X nor Y is connected.
			Pin pX = m_block.GetPin("X");
			Pin pY = m_block.GetPin("Y");
			cmbType.Enabled = !pX.Connected && !pY.Connected;

			cmbType.SelectedItem = m_block.Type;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
	 
		protected override void Dispose( bool disposing ) {
		  if( disposing ) {
			if (components != null) {
			  components.Dispose();
			}
		  }
		  base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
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
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			this.label4.Size = ((System.Drawing.Size)(resources.GetObject("label4.Size")));
			this.label4.TabIndex = ((int)(resources.GetObject("label4.TabIndex")));
			this.label4.Text = resources.GetString("label4.Text");
			this.label4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.TextAlign")));
			this.tlt.SetToolTip(this.label4, resources.GetString("label4.ToolTip"));
			this.label4.Visible = ((bool)(resources.GetObject("label4.Visible")));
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
			this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
			this.cmbType.Size = ((System.Drawing.Size)(resources.GetObject("cmbType.Size")));
			this.cmbType.TabIndex = ((int)(resources.GetObject("cmbType.TabIndex")));
			this.tlt.SetToolTip(this.cmbType, resources.GetString("cmbType.ToolTip"));
			this.cmbType.Visible = ((bool)(resources.GetObject("cmbType.Visible")));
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
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// The selected key is one of the PromoterBlockC.Types values added in the constructor.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			m_block.Type = (PromoterBlockC.Types)cmbType.SelectedItem;
		}
	}
				
}
#endregion
