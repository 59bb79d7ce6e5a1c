/*
 * Modal dialog that edits one exchange I/O variable: its name, remark, type, length and, through
 * the EU button, its engineering-unit settings. The constructor fills the type selector with the
 * fixed types and with two entries per project structure, then preselects the variable's current
 * type. Changing the type, or pressing EU, writes type and limits straight onto the variable, so
 * the original type and min/max values are kept aside for Cancel to restore. OK checks the name
 * and the length, rejects a name already used by another variable, and only then writes the fields
 * back.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIModifyExchangeVariable.
	/// </summary>
	public class UIModifyExchangeVariable : Form
	{
		XExchangeIOVariable m_variable;
		/// <summary>
		/// Snapshot taken before any editing; Cancel and the type handler use these to undo changes
		/// made directly on the variable.
		/// </summary>
		RalroVio.Controls.Pin.Types m_originaltype;
		double m_originalminvalue;
		double m_originalmaxvalue;
		/// <summary>
		/// Sibling variables used only for the case-insensitive duplicate-name check in OK.
		/// </summary>
		ArrayList		m_variables;
		internal RalroVio.Controls.ExTextBox txtRemark;
		private System.Windows.Forms.Label lblRemark;
		private System.Windows.Forms.Label lblName;
		internal RalroVio.Controls.ExTextBox txtName;
		private System.Windows.Forms.Label lblType;
		private RalroVio.Controls.SelectBox cmbTypes;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		internal RalroVio.Controls.ExTextBox txtLen;
		private System.Windows.Forms.Label lblLen;
		protected RalroVio.Controls.exButton btnEU;
		public HelpProvider				help;
		private Project m_project;
		private System.ComponentModel.Container components = null;

		public UIModifyExchangeVariable(XExchangeIOVariable variable,ArrayList variables)
		{
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();
			PLC plc=App.MainForm.CurrentPLC;
						
			m_project=plc.Project;

			lblLen.Visible=false;
			txtLen.Visible=false;
			m_variable=variable;
			m_originaltype=m_variable.Type;
			m_originalminvalue=m_variable.MinValue;
			m_originalmaxvalue=m_variable.MaxValue;
			m_variables=variables;
			txtName.Filter=ExTextBox.Filters.noSpaces;
			txtLen.Filter=ExTextBox.Filters.Ushort;
			cmbTypes.AddItem((int)Pin.Types.Bit,Pin.TypeStrings[(int)Pin.Types.Bit]);
			cmbTypes.AddItem((int)Pin.Types.Int,Pin.TypeStrings[(int)Pin.Types.Int]);
			cmbTypes.AddItem((int)Pin.Types.DInt,Pin.TypeStrings[(int)Pin.Types.DInt]);
			cmbTypes.AddItem((int)Pin.Types.Real,Pin.TypeStrings[(int)Pin.Types.Real]);
			cmbTypes.AddItem((int)Pin.Types.UInt,Pin.TypeStrings[(int)Pin.Types.UInt]);
			cmbTypes.AddItem((int)Pin.Types.UDInt,Pin.TypeStrings[(int)Pin.Types.UDInt]);
			cmbTypes.AddItem((int)Pin.Types.LReal,Pin.TypeStrings[(int)Pin.Types.LReal]);
			cmbTypes.AddItem((int)Pin.Types.BitArray,Pin.GetTextType(Pin.Types.BitArray));
			cmbTypes.AddItem((int)Pin.Types.IntArray,Pin.GetTextType(Pin.Types.IntArray));
			cmbTypes.AddItem((int)Pin.Types.DIntArray,Pin.GetTextType(Pin.Types.DIntArray));
			cmbTypes.AddItem((int)Pin.Types.RealArray,Pin.GetTextType(Pin.Types.RealArray));
			cmbTypes.AddItem((int)Pin.Types.Str,Pin.GetTextType(Pin.Types.Str));
			cmbTypes.AddItem((int)Pin.Types.WStr,Pin.GetTextType(Pin.Types.WStr));
			cmbTypes.AddItem((int)Pin.Types.UIntArray,Pin.GetTextType(Pin.Types.UIntArray));
			cmbTypes.AddItem((int)Pin.Types.UDIntArray,Pin.GetTextType(Pin.Types.UDIntArray));
			cmbTypes.AddItem((int)Pin.Types.LRealArray,Pin.GetTextType(Pin.Types.LRealArray));
			int idx=0;
			int idx2=0;
			int struidx=0;
			// Each structure gets a scalar key (idx plus the structure type) and an array key
			// (idx2 with 0x100 plus the structure and array bits). Steps of 4096 keep keys apart
			// above the low byte, e.g. the second structure gets idx 4096 and idx2 (0+4096)|0x100
			// = 4352.
			foreach(StructType structure in m_project.Structures)
			{
				cmbTypes.AddItem(idx+(int)Pin.Types.Structure,structure.Name);
				cmbTypes.AddItem(idx2|0x100|(int)Pin.Types.Structure|(int)Pin.Types.Array,structure.Name+" Array");
				// An array-of-structure type also carries the structure bit, so this can match
				// first; the test below then replaces it with the array key.
				if((variable.Type & Pin.Types.Structure)==Pin.Types.Structure && structure.Name==variable.StructureName)
					struidx=idx+(int)Pin.Types.Structure;
				if(variable.Type==(Pin.Types.Structure|Pin.Types.Array) && structure.Name==variable.StructureName)
					struidx=idx2|0x100|(int)Pin.Types.Structure|(int)Pin.Types.Array;
				idx+=4096;
				idx2=(idx2+4096)|0x100;
			}
			// For non-structure types the selector key is just the numeric type value.
			if ((m_variable.Type & Pin.Types.Structure)!=Pin.Types.Structure && m_variable.Type!=(Pin.Types.Structure|Pin.Types.Array))
				struidx=(int)m_variable.Type;

			txtLen.Value = m_variable.Len;

			// The handler is attached before the initial selection is assigned, so any change
			// event raised by that assignment already updates the length field and limits.
			cmbTypes.SelectIndexChanged+=new SelectBox.SelectIndexChangedDelegate(cmbTypes_SelectIndexChanged);
			cmbTypes.SelectedItem=struidx;

			txtName.Text=m_variable.Name;
			txtRemark.Text=m_variable.Remark;
		}

		/// <summary>
		/// Pulire le risorse in uso.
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

		#region Codice generato da Progettazione Windows Form
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIModifyExchangeVariable));
			this.lblRemark = new System.Windows.Forms.Label();
			this.txtRemark = new RalroVio.Controls.ExTextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new RalroVio.Controls.ExTextBox();
			this.lblType = new System.Windows.Forms.Label();
			this.cmbTypes = new RalroVio.Controls.SelectBox();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnEU = new RalroVio.Controls.exButton();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.lblLen = new System.Windows.Forms.Label();
			this.txtLen = new RalroVio.Controls.ExTextBox();
			this.help = new System.Windows.Forms.HelpProvider();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblRemark
			// 
			resources.ApplyResources(this.lblRemark, "lblRemark");
			this.lblRemark.Name = "lblRemark";
			// 
			// txtRemark
			// 
			this.txtRemark.BackColor = System.Drawing.SystemColors.Window;
			this.txtRemark.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtRemark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtRemark.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
			this.txtRemark.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtRemark, "txtRemark");
			this.txtRemark.Name = "txtRemark";
			this.txtRemark.Value = "";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtName
			// 
			this.txtName.BackColor = System.Drawing.SystemColors.Window;
			this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
			this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.Value = "";
			// 
			// lblType
			// 
			resources.ApplyResources(this.lblType, "lblType");
			this.lblType.Name = "lblType";
			// 
			// cmbTypes
			// 
			this.cmbTypes.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTypes.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTypes.BackEndColor = System.Drawing.Color.White;
			this.cmbTypes.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTypes.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTypes.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTypes.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTypes.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbTypes.DrawBorder = true;
			this.cmbTypes.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTypes, "cmbTypes");
			this.cmbTypes.MaxItems = 8;
			this.cmbTypes.Name = "cmbTypes";
			this.cmbTypes.Radius = 0;
			this.cmbTypes.SelectedIndex = -1;
			this.cmbTypes.SelectedItem = null;
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnEU);
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnEU
			// 
			resources.ApplyResources(this.btnEU, "btnEU");
			this.btnEU.BackColor = System.Drawing.SystemColors.Control;
			this.btnEU.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnEU.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnEU.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnEU.Caption = "EU";
			this.btnEU.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnEU.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnEU.ForeColor = System.Drawing.Color.White;
			this.btnEU.Name = "btnEU";
			this.btnEU.Radius = 9;
			this.btnEU.TrasparentColor = System.Drawing.Color.Purple;
			this.btnEU.Click += new System.EventHandler(this.btnEU_Click);
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "Ok";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblLen
			// 
			resources.ApplyResources(this.lblLen, "lblLen");
			this.lblLen.Name = "lblLen";
			// 
			// txtLen
			// 
			this.txtLen.BackColor = System.Drawing.SystemColors.Window;
			this.txtLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
			this.txtLen.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtLen, "txtLen");
			this.txtLen.Name = "txtLen";
			this.txtLen.Value = "";
			// 
			// help
			// 
			resources.ApplyResources(this.help, "help");
			// 
			// UIModifyExchangeVariable
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.txtLen);
			this.Controls.Add(this.cmbTypes);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.txtRemark);
			this.Controls.Add(this.lblLen);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lblType);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.lblRemark);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIModifyExchangeVariable";
      this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if(txtName.Text=="")
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_NAMEMISSING"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				return;
			}
			// Because && binds tighter than ||, a length of zero is rejected only for array types,
			// while a length above 9999 is rejected for every type.
			if(((Pin.Types)cmbTypes.SelectedItem & Pin.Types.Array)==Pin.Types.Array && (UInt16)txtLen.Value==0 || (UInt16)txtLen.Value > 9999)
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_WRONGARRAYLEN"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				return;
			}
			Cursor=Cursors.WaitCursor;
			foreach(Variable variable in m_variables)
			{
				// The variable being edited is skipped by reference so it may keep its own name;
				// the comparison ignores case.
				if(!Object.ReferenceEquals(variable,m_variable) && variable.Name.ToUpper()==txtName.Text.ToUpper())
				{
					Cursor=Cursors.Arrow;
					MessageBox.Show(App.Resources.GetString("MESSAGE_VARIABLEALREADYEXISTS"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					return;
				}
			}

			m_variable.Name=txtName.Text;
			m_variable.Remark=txtRemark.Text;
			// Masking with 0xff removes the structure index and the 0x100 array-entry flag,
			// leaving the type bits.
			m_variable.Type=(Pin.Types)((int)cmbTypes.SelectedItem & 0xff);
			if((m_variable.Type & Pin.Types.Structure)==Pin.Types.Structure)
			{
				string name;
				// Entries with 0x100 are the array entries whose text ends in " Array", so the
				// structure name is the text before the first space.
				if(((int)cmbTypes.SelectedItem & 0x100)!=0)
					name=cmbTypes.SelectedText.Split(' ')[0];
				else
					name=cmbTypes.SelectedText;

				m_variable.StructureLen=m_project.GetStructure(name).Len();
				m_variable.StructureName=name;
			}
			m_variable.Len = (UInt16)txtLen.Value;
			
			m_variable.Readable = true;

			Cursor=Cursors.Arrow;
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Name, remark and length are written only on OK, so Cancel needs to restore just the
		/// values the type handler and the EU button change directly.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			m_variable.Type=m_originaltype;
			m_variable.MinValue=m_originalminvalue;
			m_variable.MaxValue=m_originalmaxvalue;
			DialogResult = DialogResult.Cancel;
		}

		private void cmbTypes_SelectIndexChanged(object sender, System.EventArgs e)
		{
			// When none of the 0xf0 bits are set, the length field is hidden and filled from the
			// structure length or the per-type length table; otherwise the length field is shown
			// and EU is hidden.
			if(((int)cmbTypes.SelectedItem & 0xf0)==0)
			{
				if(((int)cmbTypes.SelectedItem & 0xff)==(int)Pin.Types.Structure)
					txtLen.Value=m_project.GetStructure(cmbTypes.SelectedText).Len();
				else
					txtLen.Text=Pin.TypeLen[(int)cmbTypes.SelectedItem & 0xff].ToString();
				lblLen.Visible=false;
				txtLen.Visible=false;
				btnEU.Visible=true;
				// Choosing a type other than the original resets the limits to that type's
				// defaults; returning to the original type brings back the saved limits.
				if(m_originaltype!=(Pin.Types)((int)cmbTypes.SelectedItem & 0xff))
				{
					m_variable.MinValue = Pin.MinValues[(int)cmbTypes.SelectedItem & 0xff];
					m_variable.MaxValue = Pin.MaxValues[(int)cmbTypes.SelectedItem & 0xff];
				}
				else
				{
					m_variable.MinValue = m_originalminvalue;
					m_variable.MaxValue = m_originalmaxvalue;
				}
			}
			else
			{
				txtLen.Visible=true;
				lblLen.Visible=true;
				btnEU.Visible=false;
			}
		}

		private void btnEU_Click(object sender, System.EventArgs e)
		{
			// The selected type is written onto the variable before the EU dialog opens, so that
			// dialog works with the current choice; Cancel reverts it.
			if(m_variable.Type!=(Pin.Types)((int)cmbTypes.SelectedItem & 0xff))
				m_variable.Type=(Pin.Types)((int)cmbTypes.SelectedItem & 0xff);
			UIEUVariable dlg = new UIEUVariable(m_variable);
			dlg.ShowDialog(this);
		}
	}
}
