/*
 * Provides the edit window for a two-input code block such as add, subtract, multiply, divide,
 * logic, min/max or average. The block constructor checks the block's concrete subclass and fills
 * the type selector with that operation's variants. It also sets the window title from a resource
 * string. The selector is locked when any of pins A, B or Y is connected. Clicking OK writes the
 * chosen variant back into the block.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;


namespace PLCSketch.UI
{
	/// <summary>
	/// エディットウィンドウクラスです。
	/// </summary>
	public class UIMath2ArgsC : UICodeBlockBase
	{
		/// <summary>
		/// The block being edited. Only the block constructor sets it; the parameterless
		/// constructor leaves it null.
		/// </summary>
		private Math2ArgsBlockC m_block;
		private System.Windows.Forms.Label label4;
		/// <summary>
		/// Each item pairs a Math2ArgsBlockC.Types value with its label, so SelectedItem yields the
		/// enum value that btnOK_Click reads back.
		/// </summary>
		private RalroVio.Controls.SelectBox cmbType;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Builds only the controls, so the selector has no items and no block is attached.
		/// </summary>
		public UIMath2ArgsC()
		{
			InitializeComponent();
		}

		public UIMath2ArgsC(Math2ArgsBlockC block, FBDProgram program) : base(block, program)
		{
			m_block = block;
			// This must run before the AddItem calls, because cmbType is created inside
			// InitializeComponent.
			InitializeComponent();
			// The first subclass match wins, and each branch lists only its own operation's
			// variants. If nothing matches, the selector stays empty and the title is unchanged.
			if(block is AddBlockC)
			{
				cmbType.AddItem(Math2ArgsBlockC.Types.ADD_8ux8u_8u, "Byte + Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.ADD_8sx8s_8s, "SByte + SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.ADD_16ux16u_16u, "UShort + UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.ADD_16sx16s_16s, "Short + Short -> Short");
				this.Text = App.Resources.GetString("STRING_ADD");
			}
				else if(block is SubBlockC)
			{
				cmbType.AddItem(Math2ArgsBlockC.Types.SUB_8ux8u_8u, "Byte - Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.SUB_8sx8s_8s, "SByte - SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.SUB_16ux16u_16u, "UShort - UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.SUB_16sx16s_16s, "Short - Short -> Short");
				this.Text = App.Resources.GetString("STRING_SUB");
			}
				else if(block is MulBlockC)
			{
				cmbType.AddItem(Math2ArgsBlockC.Types.MUL_8ux8u_8u, "Byte x Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MUL_8sx8s_8s, "SByte x SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MUL_16ux16u_16u, "UShort x UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.MUL_16sx16s_16s, "Short x Short -> Short");
				this.Text = App.Resources.GetString("STRING_MUL");
			}
				else if(block is DivBlockC)
			{
				cmbType.AddItem(Math2ArgsBlockC.Types.DIV_8ux8u_8u, "Byte / Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.DIV_8sx8s_8s, "SByte / SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.DIV_16ux16u_16u, "UShort / UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.DIV_16sx16s_16s, "Short / Short -> Short");
				this.Text = App.Resources.GetString("STRING_DIV");
			}
				else if(block is OPLBlockC)
			{
				// The logic block gets 12 items: AND, OR and XOR, each in unsigned and signed
				// forms at 8 and 16 bits.
				cmbType.AddItem(Math2ArgsBlockC.Types.AND_8ux8u_8u, "Byte AND Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.AND_8sx8s_8s, "SByte AND SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.OR_8ux8u_8u, "Byte OR Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.OR_8sx8s_8s, "SByte OR SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.XOR_8ux8u_8u, "Byte XOR Byte -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.XOR_8sx8s_8s, "SByte XOR SByte -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.AND_16ux16u_16u, "UShort & UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.AND_16sx16s_16s, "Short & Short -> Short");
				cmbType.AddItem(Math2ArgsBlockC.Types.OR_16ux16u_16u, "UShort | UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.OR_16sx16s_16s, "Short | Short -> Short");
				cmbType.AddItem(Math2ArgsBlockC.Types.XOR_16ux16u_16u, "UShort ^ UShort -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.XOR_16sx16s_16s, "Short ^ Short -> Short");
				this.Text = App.Resources.GetString("STRING_OPL");
			}
				else if(block is MinMaxBlockC)
			{
				// Min/max shares one selector, so it gets 8 items: MIN and MAX, each in the four
				// width and sign forms.
				cmbType.AddItem(Math2ArgsBlockC.Types.MIN_8ux8u_8u, "Min(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MIN_8sx8s_8s, "Min(SByte,SByte) -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MIN_16ux16u_16u, "Min(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.MIN_16sx16s_16s, "Min(Short,Short) -> Short");
				cmbType.AddItem(Math2ArgsBlockC.Types.MAX_8ux8u_8u, "Max(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MAX_8sx8s_8s, "Max(SByte,SByte) -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.MAX_16ux16u_16u, "Max(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.MAX_16sx16s_16s, "Max(Short,Short) -> Short");
				this.Text = App.Resources.GetString("STRING_MINMAX");
			}
				else if(block is AVGBlockC)
			{
				cmbType.AddItem(Math2ArgsBlockC.Types.AVG_8ux8u_8u, "Avg(Byte,Byte) -> Byte");
				cmbType.AddItem(Math2ArgsBlockC.Types.AVG_8sx8s_8s, "Avg(SByte,SByte) -> SByte");
				cmbType.AddItem(Math2ArgsBlockC.Types.AVG_16ux16u_16u, "Avg(UShort,UShort) -> UShort");
				cmbType.AddItem(Math2ArgsBlockC.Types.AVG_16sx16s_16s, "Avg(Short,Short) -> Short");
				this.Text = App.Resources.GetString("STRING_AVG");
			}
			// The pins are looked up by the names A, B and Y, the two inputs and the result.
			RalroVio.Controls.Pin pin1 = m_block.GetPin("A");
			RalroVio.Controls.Pin pin2 = m_block.GetPin("B");
			RalroVio.Controls.Pin pin3 = m_block.GetPin("Y");
			// The type can change only while all three pins are free. For example, if only Y is
			// wired, the result is !false && !false && !true, which is false, so the selector is
			// disabled.
			this.cmbType.Enabled = !pin1.Connected && !pin2.Connected && !pin3.Connected;
			// The current type is selected only after the items exist, so it can match one of
			// them.
			this.cmbType.SelectedItem = m_block.Type;
		}

		/// <summary>
		/// Releases the components container if one was created, then lets the base class dispose
		/// its own controls.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Creates the label and selector, applies localized layout from resources, and connects
		/// btnOK's Click event to btnOK_Click.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMath2ArgsSA));
			this.label4 = new System.Windows.Forms.Label();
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
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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
			// UIMath2ArgsSA
			// 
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

		#region イベントハンドラ

		/// <summary>
		/// 「OK」ボタンクリックイベント処理
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Stores the selected variant in the block by unboxing SelectedItem back to
			// Math2ArgsBlockC.Types.
			m_block.Type = (Math2ArgsBlockC.Types)this.cmbType.SelectedItem;
		}
		#endregion

	}
}
