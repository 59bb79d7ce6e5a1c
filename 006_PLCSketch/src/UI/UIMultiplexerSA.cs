/*
 * Edit dialog shared by multiplexer and demultiplexer blocks, told apart by the runtime type of
 * the block. The constructor fills selectors for data type, input/output count, selector type and
 * selector coding from the block, then titles and labels the form for the concrete kind.
 * cmb_SelectIndexChanged runs once at the end of construction and again on each change of selector
 * type or count. It enables or locks controls according to pin connections and the current
 * choices. btnOK_Click packs the choices into a type code and writes the count to Inputs or
 * Outputs.
 */
namespace PLCSketch.UI
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Resources;
	
	public class UIMultiplexerSA : UICodeBlockBase
	{
		private MultiplexerBlockSA m_block;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbType;
		private System.Windows.Forms.Label lblNIO;
		private RalroVio.Controls.SelectBox cmbIO;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.SelectBox cmbSelType;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.SelectBox cmbSelCode;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public UIMultiplexerSA()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();
		}
		
		public UIMultiplexerSA(MultiplexerBlockSA block, FBDProgram program) : base(block,program)
		{
			m_block=block;

			// This call is required by the Windows Form Designer.
			InitializeComponent();
			
			cmbType.Clear();
			
			cmbType.AddItem(1, "Bool");
			cmbType.AddItem(2, "Signed Byte");
			cmbType.AddItem(3, "Byte");
			cmbType.AddItem(4, "Short");
			cmbType.AddItem(5, "Unsigned Short");
			
			// Only the low four bits of ExtendedType are compared with the codes 1 to 5 listed
			// above.
			cmbType.SelectedItem=((int)block.ExtendedType & 15);

			cmbSelType.AddItem(false, "Bool");
			cmbSelType.AddItem(true, "Byte");
			
			cmbSelType.SelectedItem=block.DecoderByte;
			
			cmbSelType.SelectIndexChanged+=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmb_SelectIndexChanged);

			cmbIO.SelectIndexChanged+=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmb_SelectIndexChanged);
			
			cmbSelCode.AddItem(false, PLCSketch.Resources.ResStrings.STRING_MULTIPLEXER_DECODE_BIN);
			cmbSelCode.AddItem(true, PLCSketch.Resources.ResStrings.STRING_MULTIPLEXER_DECODE_BIT);
			
			cmbSelCode.SelectedItem=block.PosDecoder;
			
			// Offers counts 2 through 8.
			for(int i=2; i<9; i++)
				cmbIO.AddItem(i, i.ToString());
			
			if(block is MultiplexBlockSA)
			{
				this.Text="Multiplexer";
				lblNIO.Text=PLCSketch.Resources.ResStrings.STRING_MULTIPLEXER_NIN;
				
				cmbIO.SelectedItem=((MultiplexBlockSA)block).Inputs;
			}
			else
			{
				this.Text="Demultiplexer";
				
				lblNIO.Text=PLCSketch.Resources.ResStrings.STRING_MULTIPLEXER_NOUT;
				
				cmbIO.SelectedItem=((DemultiplexBlockSA)block).Outputs;
			}
			
			// The handler ignores its arguments, so a null call applies the initial locking rules
			// before the form is shown.
			this.cmb_SelectIndexChanged(null, null);
		}
		
		private void cmb_SelectIndexChanged(object sender, System.EventArgs e)
		{
			RalroVio.Controls.Pin sel0=m_block.GetPin("S0");
			RalroVio.Controls.Pin sel1=m_block.GetPin("S1");
			RalroVio.Controls.Pin sel2=m_block.GetPin("S2");
			
			// A connected selector pin S0, S1 or S2 locks the selector type.
			if(sel0.Connected || sel1.Connected || sel2.Connected)
				cmbSelType.Enabled=false;
			else
				cmbSelType.Enabled=true;
			
			// With more than four inputs or outputs, coding is forced to the first entry, the
			// false (binary) item, and locked.
			if(((int)cmbIO.SelectedItem)>4)
			{
				cmbSelCode.SelectedIndex=0;
				cmbSelCode.Enabled=false;
			}
			else
			{
				cmbSelCode.Enabled=true;
			}
			
			// This runs after the count check, so a byte selector still forces false and disables
			// the coding, even after it was re-enabled just above.
			if((bool)cmbSelType.SelectedItem)
			{
				cmbSelCode.SelectedItem=false;
				cmbSelCode.Enabled=false;
			}
			
			// Any connected data pin locks both type and count. Neither branch re-enables these
			// controls, so once locked they stay locked for the life of the form.
			if(m_block is MultiplexBlockSA)
			{
				for(int i=1; i<9; i++)
				{
					if(m_block.GetPin("X"+i.ToString()).Connected)
					{
						cmbType.Enabled=false;
						cmbIO.Enabled=false;
						
						break;
					}
				}
				
				if(m_block.GetPin("Y").Connected)
				{
					cmbType.Enabled=false;
					cmbIO.Enabled=false;
				}
			}
			else
			{
				for(int i=1; i<9; i++)
				{
					if(m_block.GetPin("Y"+i.ToString()).Connected)
					{
						cmbType.Enabled=false;
						cmbIO.Enabled=false;
						
						break;
					}
				}
				
				if(m_block.GetPin("X").Connected)
				{
					cmbType.Enabled=false;
					cmbIO.Enabled=false;
				}
			}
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

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMultiplexerSA));
			this.label4 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.lblNIO = new System.Windows.Forms.Label();
			this.cmbIO = new RalroVio.Controls.SelectBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cmbSelType = new RalroVio.Controls.SelectBox();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbSelCode = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();

			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));

			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));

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

			this.cmbType.MaxItems = ((System.Int32)(8));
			this.cmbType.Name = "cmbType";

			this.cmbType.Radius = ((System.Int32)(0));

			this.cmbType.SelectedIndex = -1;

			this.cmbType.SelectedItem = null;

			this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
			resources.ApplyResources(this.lblNIO, "lblNIO");
			this.lblNIO.Name = "lblNIO";

			this.help.SetShowHelp(this.lblNIO, ((bool)(resources.GetObject("lblNIO.ShowHelp"))));
			this.cmbIO.BackBorderColor = System.Drawing.Color.Black;

			this.cmbIO.BackColor = System.Drawing.SystemColors.Window;

			this.cmbIO.BackEndColor = System.Drawing.Color.White;

			this.cmbIO.BackStartColor = System.Drawing.Color.CornflowerBlue;

			this.cmbIO.BorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbIO.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbIO.ButtonEndColor = System.Drawing.Color.LightBlue;

			this.cmbIO.ButtonStartColor = System.Drawing.Color.Navy;

			this.cmbIO.DrawBorder = true;

			this.cmbIO.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbIO, "cmbIO");

			this.cmbIO.MaxItems = ((System.Int32)(8));
			this.cmbIO.Name = "cmbIO";

			this.cmbIO.Radius = ((System.Int32)(0));

			this.cmbIO.SelectedIndex = -1;

			this.cmbIO.SelectedItem = null;

			this.help.SetShowHelp(this.cmbIO, ((bool)(resources.GetObject("cmbIO.ShowHelp"))));
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";

			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.cmbSelType.BackBorderColor = System.Drawing.Color.Black;

			this.cmbSelType.BackColor = System.Drawing.SystemColors.Window;

			this.cmbSelType.BackEndColor = System.Drawing.Color.White;

			this.cmbSelType.BackStartColor = System.Drawing.Color.CornflowerBlue;

			this.cmbSelType.BorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbSelType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbSelType.ButtonEndColor = System.Drawing.Color.LightBlue;

			this.cmbSelType.ButtonStartColor = System.Drawing.Color.Navy;

			this.cmbSelType.DrawBorder = true;

			this.cmbSelType.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbSelType, "cmbSelType");

			this.cmbSelType.MaxItems = ((System.Int32)(8));
			this.cmbSelType.Name = "cmbSelType";

			this.cmbSelType.Radius = ((System.Int32)(0));

			this.cmbSelType.SelectedIndex = -1;

			this.cmbSelType.SelectedItem = null;

			this.help.SetShowHelp(this.cmbSelType, ((bool)(resources.GetObject("cmbSelType.ShowHelp"))));
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";

			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			this.cmbSelCode.BackBorderColor = System.Drawing.Color.Black;

			this.cmbSelCode.BackColor = System.Drawing.SystemColors.Window;

			this.cmbSelCode.BackEndColor = System.Drawing.Color.White;

			this.cmbSelCode.BackStartColor = System.Drawing.Color.CornflowerBlue;

			this.cmbSelCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbSelCode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;

			this.cmbSelCode.ButtonEndColor = System.Drawing.Color.LightBlue;

			this.cmbSelCode.ButtonStartColor = System.Drawing.Color.Navy;

			this.cmbSelCode.DrawBorder = true;

			this.cmbSelCode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbSelCode, "cmbSelCode");

			this.cmbSelCode.MaxItems = ((System.Int32)(8));
			this.cmbSelCode.Name = "cmbSelCode";

			this.cmbSelCode.Radius = ((System.Int32)(0));

			this.cmbSelCode.SelectedIndex = -1;

			this.cmbSelCode.SelectedItem = null;

			this.help.SetShowHelp(this.cmbSelCode, ((bool)(resources.GetObject("cmbSelCode.ShowHelp"))));

			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbSelCode);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.cmbSelType);
			this.Controls.Add(this.lblNIO);
			this.Controls.Add(this.cmbIO);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbType);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIMultiplexerSA";

			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.cmbIO, 0);
			this.Controls.SetChildIndex(this.lblNIO, 0);
			this.Controls.SetChildIndex(this.cmbSelType, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.cmbSelCode, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.ResumeLayout(false);
		}
		#endregion
		
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Example: Short (4) with a byte selector on a demultiplexer gives 4 | 0x100 | 0x1000
			// = 0x1104.
			int type=(int)cmbType.SelectedItem;
			
			if((bool)cmbSelType.SelectedItem)
				type|=0x100;
			
			if(m_block is DemultiplexBlockSA)
				type|=0x1000;
			
			m_block.PosDecoder=(bool)cmbSelCode.SelectedItem;
			m_block.DecoderByte=(bool)cmbSelType.SelectedItem;
			
			m_block.Type=(MultiplexerBlockSA.Types)type;
			
			if(m_block is MultiplexBlockSA)
				((MultiplexBlockSA)m_block).Inputs=((int)cmbIO.SelectedItem);
			else
				((DemultiplexBlockSA)m_block).Outputs=((int)cmbIO.SelectedItem);
		}

		private void cmbDevType_SelectIndexChanged(object sender, System.EventArgs e)
		{
		}
	}
}
