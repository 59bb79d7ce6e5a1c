using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Editor panel for a MoveData1Block: the two-argument constructor copies the block's pin and
	/// data settings into the controls, and btnOK_Click writes them back.
	/// </summary>
	public class UIMoveData1 : UICodeBlockBase
	{
		/// <summary>
		/// The block being edited. Only the two-argument constructor sets it; the parameterless
		/// constructor leaves it null.
		/// </summary>
		private PLCSketch.MoveData1Block m_block;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk2;
		private RalroVio.Controls.Checker chk1;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbType;
		private RalroVio.Controls.Checker chk3;		
		private System.Windows.Forms.Label lblIndex;
		private System.Windows.Forms.Label lblSlice;
		protected RalroVio.Controls.ExTextBox txtIndex;
		protected RalroVio.Controls.ExTextBox txtSlice;
		private System.ComponentModel.IContainer components;

		#region codice inserito dall'utente
		public UIMoveData1() : base()
		{
			InitializeComponent();
		}
		
		
		/// <summary>
		/// Inzializza una nuova istanza di UIMoveData1.
		/// </summary>
		/// <remarks>Usato la prima volta quando il blocco viene aggiunto al programma.</remarks>
		public UIMoveData1(MoveData1Block block,PLCSketch.FBDProgram program) : base(block,program)
		{
			InitializeComponent();

			this.m_block = block;
			// Each item key combines a base type with the Array flag, so the six entries match the
			// value selected later from TypeData.
			cmbType.AddItem(Pin.Types.BOOL | Pin.Types.Array,Pin.GetTextType(Pin.Types.BOOL | Pin.Types.Array));
			cmbType.AddItem(Pin.Types.BYTE | Pin.Types.Array,Pin.GetTextType(Pin.Types.BYTE | Pin.Types.Array));
			cmbType.AddItem(Pin.Types.WORD | Pin.Types.Array,Pin.GetTextType(Pin.Types.WORD | Pin.Types.Array));
			cmbType.AddItem(Pin.Types.DWORD | Pin.Types.Array,Pin.GetTextType(Pin.Types.DWORD | Pin.Types.Array));
			cmbType.AddItem(Pin.Types.INT | Pin.Types.Array,Pin.GetTextType(Pin.Types.INT | Pin.Types.Array));
			cmbType.AddItem(Pin.Types.DINT | Pin.Types.Array,Pin.GetTextType(Pin.Types.DINT | Pin.Types.Array));
			// chk1 is checked when the NotConnected bit is set in the E pin's shape.
			chk1.Checked = ((m_block.GetPin("E").Shape & Pin.PinType.NotConnected) != 0);
			chk2.Checked = !m_block.GetPin("E").Hide;
			// While the E pin is connected, its visibility cannot be toggled here.
			chk2.Enabled = !m_block.GetPin("E").Connected;
			chk3.Checked = ((((Pin)m_block.Pins[1]).Shape & Pin.PinType.NotConnected) != 0);

			// For each mode, the data type list is locked while any of that mode's table or data
			// pins is connected.
			switch(m_block.MoveDataType)
			{
				case MoveData1Block.MoveDataTypes.MOVE:
				case MoveData1Block.MoveDataTypes.MOVECLOCKED:
				case MoveData1Block.MoveDataTypes.SLICER:
					cmbType.Enabled = !m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected;
					break;
				case MoveData1Block.MoveDataTypes.COMPRESSOR:
					// Only COMPRESSOR shows the slice fields. They accept digits only, and their
					// values are converted through UInt16.
					lblIndex.Visible = true;
					lblSlice.Visible = true;
					txtIndex.Visible = true;
					txtSlice.Visible = true;
					txtSlice.Filter = ExTextBox.Filters.Digit;
					txtIndex.Filter = ExTextBox.Filters.Digit;
					txtSlice.Value = Convert.ToUInt16(m_block.SliceL);
					txtIndex.Value = Convert.ToUInt16(m_block.SliceIndex);
					
					cmbType.Enabled = !m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected;
					break;
				case MoveData1Block.MoveDataTypes.TABLESEQUENCER:
				case MoveData1Block.MoveDataTypes.SELECTOR:
				case MoveData1Block.MoveDataTypes.SELECTORCLOCKED:
					cmbType.Enabled = !m_block.GetPin("TBL").Connected && !m_block.GetPin("Y").Connected;
					break;
				
				case MoveData1Block.MoveDataTypes.FILLER:
					cmbType.Enabled = !m_block.GetPin("TBL").Connected && !m_block.GetPin("X").Connected;
					break;
					
			}
			// TypeData is stored without the Array flag here, so it is ORed in to match the keys
			// above. For example, BYTE selects the BYTE|Array entry.
			cmbType.SelectedItem = m_block.TypeData |Pin.Types.Array;
			chk2.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk2_PostClick);
			// Invoked once by hand so that chk1's enabled state matches chk2's initial value.
			chk2_PostClick(null,null);			
			this.Paint += new PaintEventHandler(UIMoveData1_Paint);
		}
		#endregion



		#region Codice generato dalWindows Form Designer
		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIMoveData1));
			this.label2 = new System.Windows.Forms.Label();
			this.chk2 = new RalroVio.Controls.Checker();
			this.chk1 = new RalroVio.Controls.Checker();
			this.label5 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.chk3 = new RalroVio.Controls.Checker();
			this.lblIndex = new System.Windows.Forms.Label();
			this.lblSlice = new System.Windows.Forms.Label();
			this.txtIndex = new RalroVio.Controls.ExTextBox();
			this.txtSlice = new RalroVio.Controls.ExTextBox();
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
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
			// chk1
			// 
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk1.Caption = "Nega l\'enable";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk1, "chk1");
			this.chk1.Name = "chk1";
			this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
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
			// chk3
			// 
			this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk3.Caption = "Nega uscita  fine tabella/overflow";
			this.chk3.Checked = false;
			this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk3, "chk3");
			this.chk3.Name = "chk3";
			this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
			this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// lblIndex
			// 
			resources.ApplyResources(this.lblIndex, "lblIndex");
			this.lblIndex.Name = "lblIndex";
			this.help.SetShowHelp(this.lblIndex, ((bool)(resources.GetObject("lblIndex.ShowHelp"))));
			// 
			// lblSlice
			// 
			resources.ApplyResources(this.lblSlice, "lblSlice");
			this.lblSlice.Name = "lblSlice";
			this.help.SetShowHelp(this.lblSlice, ((bool)(resources.GetObject("lblSlice.ShowHelp"))));
			// 
			// txtIndex
			// 
			this.txtIndex.AcceptsTab = true;
			this.txtIndex.BackColor = System.Drawing.SystemColors.Window;
			this.txtIndex.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtIndex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtIndex.Filter = RalroVio.Controls.ExTextBox.Filters.Text;
			this.txtIndex.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtIndex, "txtIndex");
			this.txtIndex.Name = "txtIndex";
			this.help.SetShowHelp(this.txtIndex, ((bool)(resources.GetObject("txtIndex.ShowHelp"))));
			this.txtIndex.Value = "";
			// 
			// txtSlice
			// 
			this.txtSlice.AcceptsTab = true;
			this.txtSlice.BackColor = System.Drawing.SystemColors.Window;
			this.txtSlice.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtSlice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtSlice.Filter = RalroVio.Controls.ExTextBox.Filters.Text;
			this.txtSlice.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtSlice, "txtSlice");
			this.txtSlice.Name = "txtSlice";
			this.help.SetShowHelp(this.txtSlice, ((bool)(resources.GetObject("txtSlice.ShowHelp"))));
			this.txtSlice.Value = "";
			// 
			// UIMoveData1
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.txtSlice);
			this.Controls.Add(this.txtIndex);
			this.Controls.Add(this.lblSlice);
			this.Controls.Add(this.lblIndex);
			this.Controls.Add(this.chk3);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIMoveData1";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.chk3, 0);
			this.Controls.SetChildIndex(this.lblIndex, 0);
			this.Controls.SetChildIndex(this.lblSlice, 0);
			this.Controls.SetChildIndex(this.txtIndex, 0);
			this.Controls.SetChildIndex(this.txtSlice, 0);
			this.ResumeLayout(false);
		}
		#endregion
		#region eventi
		void UIMoveData1_Paint(object sender,PaintEventArgs e)
		{
			// The frame surrounds chk1 through chk3. Its top is 5 px above chk1, and height
			// chk3.Bottom - chk1.Top + 9 puts its bottom 4 px below chk3.
			Rectangle r = new Rectangle(cmbType.Left,chk1.Top - 5,cmbType.Width,chk3.Bottom - chk1.Top + 9);
			using(Pen p = new Pen(cmbType.BorderColor))
			{
				e.Graphics.DrawRectangle(p,r);
			}
		}
		
		/// <summary>
		/// Assigning Shape replaces the whole value with NotConnected or Normal rather than
		/// toggling a single bit.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if(chk1.Checked)
			{
				m_block.GetPin("E").Shape = Pin.PinType.NotConnected;
			}
			else
			{
				m_block.GetPin("E").Shape = Pin.PinType.Normal;
			}
			
			if(chk3.Checked)
			{
				m_block.GetPin("ET").Shape = Pin.PinType.NotConnected;
			}
			else
				((Pin)m_block.Pins[1]).Shape = Pin.PinType.Normal;
			m_block.GetPin("E").Hide = !chk2.Checked;
			m_block.NegateE = chk1.Checked;
			m_block.NegateET = chk3.Checked;
			// The selected key, including the Array flag, is stored as TypeData.
			m_block.TypeData = (Pin.Types)cmbType.SelectedItem;
			
			if(this.m_block.MoveDataType == MoveData1Block.MoveDataTypes.COMPRESSOR)
			{
				// If either conversion fails (empty, non-digit, or above 65535), both values fall
				// back to 1 and 0. This happens even when SliceL had already been set.
				try
				{
					this.m_block.SliceL = Convert.ToUInt16(txtSlice.Value);
					this.m_block.SliceIndex = Convert.ToUInt16(txtIndex.Value);
				}
				catch
				{
					this.m_block.SliceL = 1;
					this.m_block.SliceIndex = 0;
				}
			}
		}

		/// <summary>
		/// Negation is only allowed while the enable pin is shown. Unchecking chk2 also clears
		/// chk1.
		/// </summary>
		private void chk2_PostClick(object sender, System.EventArgs e)
		{
			chk1.Enabled =  chk2.Checked;
			if(! chk1.Enabled)
			{
				chk1.Checked = false;
			}
		}
		#endregion
	}
}
