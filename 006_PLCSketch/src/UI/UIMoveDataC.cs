/*
 * Edits a move-data block. The constructor offers four pin types and shows whether the enable pin
 * E is visible. It then picks, by the block's MoveDataType, which data pins set the shown type and
 * whether it can be changed, and loads the caption from resources. The OK handler writes the
 * chosen type back to the same pins for each kind and turns the checkbox into E's Hide flag. A
 * Paint handler frames the checkbox row. Only the constructor that takes a block sets m_block,
 * which both handlers read.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIMoveDataC : UICodeBlockBase
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbType;

		#region Constructor

		public UIMoveDataC(): base()
		{
			InitializeComponent();
		}

		public UIMoveDataC(MoveDataBlockC block, FBDProgram program)
			: base(block, program)
		{
			InitializeComponent();

			m_block = block;
			cmbType.AddItem(RalroVio.Controls.Pin.Types.INT, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.INT));
			cmbType.AddItem(RalroVio.Controls.Pin.Types.DINT, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.DINT));
			cmbType.AddItem(RalroVio.Controls.Pin.Types.REAL, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.REAL));
			cmbType.AddItem(RalroVio.Controls.Pin.Types.TIME, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.TIME));

			// The checkbox shows the opposite of E's Hide flag. It is locked while E is connected,
			// so a wired enable pin cannot be hidden from this dialog.
			chk2.Checked = !m_block.GetPin("E").Hide;
			chk2.Enabled = !m_block.GetPin("E").Connected;

			switch (m_block.MoveDataType)
			{
				case MoveDataBlockC.MoveDataTypes.MOVE:
					// The type can change only while neither TBLX nor TBLY is wired. The shown
					// type is read from TBLX, which btnOK always keeps equal to TBLY.
					cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
					cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
					Text = App.Resources.GetString("BLOCK_MOVEDATA_00");
					break;

				case MoveDataBlockC.MoveDataTypes.MOVECLOCKED:
					cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
					cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
					Text = App.Resources.GetString("BLOCK_MOVEDATA_01");
					break;

				case MoveDataBlockC.MoveDataTypes.MOVECLOCKEDONE:
					cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
					cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
					// MOVECLOCKEDONE reuses the caption resource of MOVECLOCKED.
					Text = App.Resources.GetString("BLOCK_MOVEDATA_01");
					break;

				case MoveDataBlockC.MoveDataTypes.TABLESEQUENCER:
					// For the table kinds the lock checks TBL and the second pin that btnOK
					// retypes along with it, Y here and X for FILLER.
					cmbType.Enabled = (!m_block.GetPin("TBL").Connected && !m_block.GetPin("Y").Connected);
					cmbType.SelectedItem = m_block.GetPin("TBL").Type;
					Text = App.Resources.GetString("BLOCK_MOVEDATA_02");
					break;

				case MoveDataBlockC.MoveDataTypes.FILLER:
					cmbType.Enabled = (!m_block.GetPin("TBL").Connected && !m_block.GetPin("X").Connected);
					cmbType.SelectedItem = m_block.GetPin("TBL").Type;
					Text = App.Resources.GetString("BLOCK_MOVEDATA_03");
					break;
			}

			this.Paint += new PaintEventHandler(this.UIMoveDataSA_Paint);
		}
		#endregion

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMoveDataSA));
			this.label2 = new System.Windows.Forms.Label();
			this.chk2 = new RalroVio.Controls.Checker();
			this.label5 = new System.Windows.Forms.Label();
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
			this.chk2.Caption = "Utilizza il pin di enable";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk2, "chk2");
			this.chk2.Name = "chk2";
			this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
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
			// UIMoveDataSA
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label5);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIMoveDataSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.ResumeLayout(false);
		}
		#endregion

		#region Private

		private MoveDataBlockC m_block = null;

		private void UIMoveDataSA_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The frame spans cmbType's width and the checkbox's height with margins. With chk2
			// Top 40 and Bottom 60, it starts at y 35 and is 29 high, so it ends at 64, four
			// pixels below the checkbox.
			Rectangle rect = new Rectangle(cmbType.Left, chk2.Top - 5, cmbType.Width, (chk2.Bottom - chk2.Top) + 9);

			using (Pen pen = new Pen(cmbType.BorderColor))
			{
				e.Graphics.DrawRectangle(pen, rect);
			}
		}


		/// Gestisce l'evento click sul pulsante <b>OK</b>.
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// An unchecked box hides the pin, mirroring how the constructor set the box.
			m_block.GetPin("E").Hide = !chk2.Checked;

			Pin.Types type = (Pin.Types)cmbType.SelectedItem;

			switch (m_block.MoveDataType)
			{
				case MoveDataBlockC.MoveDataTypes.MOVE:
					m_block.GetPin("TBLX").Type = type;
					m_block.GetPin("TBLY").Type = type;
					break;

				case MoveDataBlockC.MoveDataTypes.MOVECLOCKED:
					m_block.GetPin("TBLX").Type = type;
					m_block.GetPin("TBLY").Type = type;
					break;

				case MoveDataBlockC.MoveDataTypes.MOVECLOCKEDONE:
					m_block.GetPin("TBLX").Type = type;
					m_block.GetPin("TBLY").Type = type;
					break;

				case MoveDataBlockC.MoveDataTypes.TABLESEQUENCER:
					m_block.GetPin("TBL").Type = type;
					// Y gets the chosen type masked with 15, which keeps only its low four bits,
					// while TBL keeps the full value.
					m_block.GetPin("Y").Type = (type & (Pin.Types)15);
					break;

				case MoveDataBlockC.MoveDataTypes.FILLER:
					m_block.GetPin("TBL").Type = type;
					m_block.GetPin("X").Type = (type & (Pin.Types)15);
					break;
			}
		}
		#endregion
	}
}
