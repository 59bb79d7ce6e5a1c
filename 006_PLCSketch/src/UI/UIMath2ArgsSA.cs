/*
 * Edits a Math2ArgsBlockSA in a dialog built on UICodeBlockBase by choosing one operation variant
 * from a list. The constructor tests the block's runtime subtype to decide which Types values to
 * offer and which caption to load from resources. It then selects the block's current Type, and
 * btnOK_Click stores the chosen value back. The list can be changed only while none of the A, B
 * and Y pins is connected.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIMath2ArgsSA : UICodeBlockBase
	{
		private Math2ArgsBlockSA m_block;
		private Label label4;
		private SelectBox cmbType;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Parameterless constructor used by the designer; m_block stays null here.
		/// </summary>
		public UIMath2ArgsSA() {
			InitializeComponent();
		}

		public UIMath2ArgsSA(Math2ArgsBlockSA block, FBDProgram program) : base(block, program) {
			m_block = block;
			InitializeComponent();

			// A block of none of the tested subtypes gets no list items and keeps its caption.
			if (block is AddBlockSA) {
				// Each arithmetic group offers 8-bit and 16-bit forms, unsigned and signed, with
				// both operands and the result of the same type. The labels are fixed text, while
				// the caption comes from resources.
				cmbType.AddItem(Math2ArgsBlockSA.Types.ADD_8ux8u_8u, "Byte + Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.ADD_8sx8s_8s, "SByte + SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.ADD_16ux16u_16u, "UShort + UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.ADD_16sx16s_16s, "Short + Short -> Short");

				Text = App.Resources.GetString("STRING_ADD");
			}
			else if (block is SubBlockSA) {
				cmbType.AddItem(Math2ArgsBlockSA.Types.SUB_8ux8u_8u, "Byte - Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.SUB_8sx8s_8s, "SByte - SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.SUB_16ux16u_16u, "UShort - UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.SUB_16sx16s_16s, "Short - Short -> Short");

				Text = App.Resources.GetString("STRING_SUB");
			}
			else if (block is MulBlockSA) {
				cmbType.AddItem(Math2ArgsBlockSA.Types.MUL_8ux8u_8u, "Byte x Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MUL_8sx8s_8s, "SByte x SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.MUL_16ux16u_16u, "UShort x UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MUL_16sx16s_16s, "Short x Short -> Short");

				Text = App.Resources.GetString("STRING_MUL");
			}
			else if (block is DivBlockSA) {
				cmbType.AddItem(Math2ArgsBlockSA.Types.DIV_8ux8u_8u, "Byte / Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.DIV_8sx8s_8s, "SByte / SByte -> SByte");
				
				cmbType.AddItem(Math2ArgsBlockSA.Types.DIV_16ux16u_16u, "UShort / UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.DIV_16sx16s_16s, "Short / Short -> Short");

				Text = App.Resources.GetString("STRING_DIV");
			}
			else if (block is OPLBlockSA) {
				// The logic block offers three operations across four type forms, giving twelve
				// entries. Its 8-bit labels spell out AND, OR and XOR, while its 16-bit labels use
				// &, | and ^.
				cmbType.AddItem(Math2ArgsBlockSA.Types.AND_8ux8u_8u, "Byte AND Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.AND_8sx8s_8s, "SByte AND SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.OR_8ux8u_8u, "Byte OR Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.OR_8sx8s_8s, "SByte OR SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.XOR_8ux8u_8u, "Byte XOR Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.XOR_8sx8s_8s, "SByte XOR SByte -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.AND_16ux16u_16u, "UShort & UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.AND_16sx16s_16s, "Short & Short -> Short");

				cmbType.AddItem(Math2ArgsBlockSA.Types.OR_16ux16u_16u, "UShort | UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.OR_16sx16s_16s, "Short | Short -> Short");

				cmbType.AddItem(Math2ArgsBlockSA.Types.XOR_16ux16u_16u, "UShort ^ UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.XOR_16sx16s_16s, "Short ^ Short -> Short");

				Text = App.Resources.GetString("STRING_OPL");
			}
			else if (block is MinMaxBlockSA) {
				// Min and max share one block, so both operations appear in a single list of eight
				// entries.
				cmbType.AddItem(Math2ArgsBlockSA.Types.MIN_8ux8u_8u, "Min(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MIN_8sx8s_8s, "Min(SByte,SByte) -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.MIN_16ux16u_16u, "Min(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MIN_16sx16s_16s, "Min(Short,Short) -> Short");
				
				cmbType.AddItem(Math2ArgsBlockSA.Types.MAX_8ux8u_8u, "Max(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MAX_8sx8s_8s, "Max(SByte,SByte) -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.MAX_16ux16u_16u, "Max(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.MAX_16sx16s_16s, "Max(Short,Short) -> Short");
				
				Text = App.Resources.GetString("STRING_MINMAX");
			}
			else if (block is AVGBlockSA) {
				cmbType.AddItem(Math2ArgsBlockSA.Types.AVG_8ux8u_8u, "Avg(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockSA.Types.AVG_8sx8s_8s, "Avg(SByte,SByte) -> SByte");

				cmbType.AddItem(Math2ArgsBlockSA.Types.AVG_16ux16u_16u, "Avg(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockSA.Types.AVG_16sx16s_16s, "Avg(Short,Short) -> Short");

				Text = App.Resources.GetString("STRING_AVG");
			}

			Pin pinA = m_block.GetPin("A");
			Pin pinB = m_block.GetPin("B");
			Pin pinY = m_block.GetPin("Y");

			// The type can be changed only while A, B and Y are all unconnected; one wired pin
			// locks the list.
			cmbType.Enabled = !pinA.Connected && !pinB.Connected && !pinY.Connected;

			// This is set after the items are added, so the current Type can be matched against
			// the keys already in the list.
			cmbType.SelectedItem = m_block.Type;
		}

		/// <summary>
		/// Releases the designer container only on an explicit dispose, then lets the base dialog
		/// release its own controls.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMath2ArgsSA));
			this.label4 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbType);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIMath2ArgsSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Runs on OK. The selection is unboxed straight to Types, which holds because every key
		/// added in the constructor is a Types value.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			m_block.Type = (Math2ArgsBlockSA.Types)cmbType.SelectedItem;
		}
	}
}
