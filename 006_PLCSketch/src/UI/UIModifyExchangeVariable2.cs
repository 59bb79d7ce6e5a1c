/*
 * A modal dialog that edits one exchange variable's name, remark, type and length in place. The
 * type selector keys carry the pin type in the low byte; structure entries also carry the
 * structure's position in multiples of 0x1000, and structure arrays carry the extra bit 0x100, so
 * entries that share a type still get distinct keys. Changing the selection adjusts the length
 * field, the EU button and the variable's min/max limits at once. OK validates the input and
 * writes the remaining fields. Cancel puts back the type and limits that the selector or the EU
 * dialog may have changed while the form was open.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIModifyExchangeVariable2.
	/// </summary>
	public class UIModifyExchangeVariable2 : System.Windows.Forms.Form
	{
		#region Property
		/// <summary>
		/// The variable being edited. The type handler and the EU button write its Type, MinValue
		/// and MaxValue straight away, while name, remark and length are only written by OK.
		/// </summary>
		XExchangeAdvancedIOVariable m_variable;
		/// <summary>
		/// Snapshot taken in the constructor. Cancel restores it, and the type handler compares
		/// against it to decide whether the limits should be reset.
		/// </summary>
		Pin.Types m_originaltype;
		double m_originalminvalue;
		double m_originalmaxvalue;
		#endregion

		#region Constructor

		/// <summary>
		/// Variables checked for a name clash on OK. The edited variable may appear in it because
		/// the check skips it by reference.
		/// </summary>
		ArrayList m_variables = null;
		internal ExTextBox txtRemark;
		private System.Windows.Forms.Label lblRemark;
		private System.Windows.Forms.Label lblName;
		internal ExTextBox txtName;
		private System.Windows.Forms.Label lblType;
		private RalroVio.Controls.SelectBox cmbTypes;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		internal ExTextBox txtLen;
		private System.Windows.Forms.Label lblLen;
		protected exButton btnEU;
		public System.Windows.Forms.HelpProvider help;
		Project m_project;
		private System.ComponentModel.Container components = null;

		public UIModifyExchangeVariable2(XExchangeAdvancedIOVariable variable, ArrayList variables)
		{
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();

			PLC Plc = App.MainForm.CurrentPLC;

			m_project	= Plc.Project;

			lblLen.Visible = false;
			txtLen.Visible = false;

			m_variable		= variable;
			m_originaltype	= m_variable.Type;
			m_originalminvalue	= m_variable.MinValue;
			m_originalmaxvalue	= m_variable.MaxValue;

			m_variables = variables;

			txtName.Filter	= ExTextBox.Filters.LetterAndNumberWithoutSpace;
			txtLen.Filter	= ExTextBox.Filters.NumberUnsigned;

			cmbTypes.AddItem((int)Pin.Types.Digital, Pin.TypeStrings[0]);
			cmbTypes.AddItem((int)Pin.Types.SmallInteger, Pin.TypeStrings[1]);
			cmbTypes.AddItem((int)Pin.Types.LongInteger, Pin.TypeStrings[2]);
			cmbTypes.AddItem((int)Pin.Types.Real, Pin.TypeStrings[3]);
			cmbTypes.AddItem((int)Pin.Types.DINT, Pin.TypeStrings[4]);
			cmbTypes.AddItem((int)Pin.Types.Group, Pin.TypeStrings[7]);
			cmbTypes.AddItem((int)Pin.Types.Tag, Pin.TypeStrings[8]);
			cmbTypes.AddItem((int)Pin.Types.Text, Pin.TypeStrings[9]);

			cmbTypes.AddItem((int)Pin.Types.SmallIntegerArray, Pin.GetTextType(Pin.Types.SmallIntegerArray));
			cmbTypes.AddItem((int)Pin.Types.LongIntegerArray, Pin.GetTextType(Pin.Types.LongIntegerArray));
			cmbTypes.AddItem((int)Pin.Types.RealArray, Pin.GetTextType(Pin.Types.RealArray));
			cmbTypes.AddItem((int)Pin.Types.DINTArray, Pin.GetTextType(Pin.Types.DINTArray));
			cmbTypes.AddItem((int)Pin.Types.TimerArray, Pin.GetTextType(Pin.Types.TimerArray));
			cmbTypes.AddItem((int)Pin.Types.CounterArray, Pin.GetTextType(Pin.Types.CounterArray));
			cmbTypes.AddItem((int)Pin.Types.GroupArray, Pin.GetTextType(Pin.Types.GroupArray));
			cmbTypes.AddItem((int)Pin.Types.TagArray, Pin.GetTextType(Pin.Types.TagArray));
			cmbTypes.AddItem((int)Pin.Types.TextArray, Pin.GetTextType(Pin.Types.TextArray));

			// Running offsets that keep each structure's pair of keys distinct. The scalar key
			// grows by 0x1000 per structure; the array key also keeps the 0x100 bit.
			int StructureSelected = 0;
			int StructureSelectedArray = 0;
			int SelectedType = 0;

			foreach(StructType Struct in m_project.Structures)
			{
				// With two structures the scalar keys are Structure and 0x1000|Structure, and the
				// array keys are 0x100|Structure|Array and 0x1100|Structure|Array.
				cmbTypes.AddItem(StructureSelected | (int)Pin.Types.Structure, Struct.Name);
				cmbTypes.AddItem(StructureSelectedArray | 0x100 | (int)(Pin.Types.Structure | Pin.Types.Array), Struct.Name + " Array");

				// A Structure|Array type also passes this bit test. The check below then
				// overwrites the choice with the array key when the names match.
				if(((int)variable.Type & (int)Pin.Types.Structure) == (int)Pin.Types.Structure && Struct.Name == variable.StructureName)
					SelectedType = StructureSelected | (int)Pin.Types.Structure;
				if(variable.Type == (Pin.Types.Structure | Pin.Types.Array) && Struct.Name == variable.StructureName)
					SelectedType = StructureSelectedArray | 0x100 | (int)(Pin.Types.Structure | Pin.Types.Array);

				StructureSelected		+= 0x1000;
				StructureSelectedArray	= (StructureSelectedArray + 0x1000) | 0x100;
			}

			// Types that are not structures are selected by their raw enum value, which is the
			// same key given to them above.
			if(((int)m_variable.Type & (int)Pin.Types.Structure) != (int)Pin.Types.Structure && m_variable.Type != (Pin.Types.Structure | Pin.Types.Array))
				SelectedType = (int)m_variable.Type;

			txtLen.Value 		= m_variable.Len;
			// The handler is attached before SelectedItem is assigned. If the control raises the
			// event for that assignment, the length field, the EU button and the limits follow the
			// initial type.
			cmbTypes.SelectIndexChanged	+= new SelectBox.SelectIndexChangedDelegate(cmbTypes_SelectIndexChanged);
			cmbTypes.SelectedItem	= SelectedType;

			txtName.Text		= m_variable.Name;
			txtRemark.Text		= m_variable.Remark;
		}

		/// <summary>
		/// Pulire le risorse in uso.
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
		#endregion

		#region Windows Form Designer generated code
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
			this.txtRemark.Filter = RalroVio.Controls.ExTextBox.Filters.All;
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
			this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.All;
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Header;
			// 
			// btnEU
			// 
			resources.ApplyResources(this.btnEU, "btnEU");
			this.btnEU.BackColor = System.Drawing.SystemColors.Control;
			this.btnEU.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnEU.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnEU.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
			this.txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.All;
			this.txtLen.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtLen, "txtLen");
			this.txtLen.Name = "txtLen";
			this.txtLen.Value = "";
			// 
			// help
			// 
			resources.ApplyResources(this.help, "help");
			// 
			// UIModifyExchangeVariable2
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
			if(txtName.Text == "")
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_NAMEMISSING"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			// `&&` binds before `||`, so an array with length 0 is rejected, and any type with a
			// length above 9999 is rejected as well.
			if(((Pin.Types)(int)cmbTypes.SelectedItem & Pin.Types.Array) != 0 && (ushort)txtLen.Value == 0 || (ushort)txtLen.Value > 9999)
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_WRONGARRAYLEN"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			this.Cursor = Cursors.WaitCursor;

			foreach(Variable var in m_variables)
			{
				// The comparison ignores case, so "Speed" and "SPEED" clash.
				if(var != m_variable && var.Name.ToUpper() == txtName.Text.ToUpper())
				{
					this.Cursor = Cursors.Arrow;
					MessageBox.Show(App.Resources.GetString("MESSAGE_VARIABLEALREADYEXISTS"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
			}
			m_variable.Name		= txtName.Text;
			m_variable.Remark	= txtRemark.Text;
			// Masking with 0xFF removes the structure position and the 0x100 marker, leaving only
			// the pin type.
			m_variable.Type		= (Pin.Types)(0xFF & (int)cmbTypes.SelectedItem);

			if((m_variable.Type & Pin.Types.Structure) == Pin.Types.Structure)
			{
				string	Struct = "";
				if(((int)cmbTypes.SelectedItem & 0x100) != 0)
				{
					// Array entries are shown as "<name> Array", so the first space-separated word
					// gives the structure name.
					Struct=cmbTypes.SelectedText.Split(' ')[0];
				}
				else
				{
					Struct=cmbTypes.SelectedText;
				}
				if((((Pin.Types)(int)cmbTypes.SelectedItem) & Pin.Types.Array) == Pin.Types.Array)
				{
					m_variable.StructureLen	= m_project.GetStructure(Struct).Len();
					m_variable.StructureName	= Struct;
				}
				else
				{
					m_variable.StructureLen	= m_project.GetStructure(Struct).Len();
					m_variable.StructureName	= Struct;
				}
			}
			if((m_variable.Type & Pin.Types.Array) != 0)
				m_variable.Len   = (ushort)txtLen.Value;
			else
				m_variable.Len   = (ushort)txtLen.Value;
			m_variable.Readable = true;
			this.Cursor = Cursors.Arrow;
			this.DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{	
			// Only the fields changed before OK need restoring, because name, remark and length
			// have not been written yet.
			m_variable.Type		= m_originaltype;
			m_variable.MinValue	= m_originalminvalue;
			m_variable.MaxValue	= m_originalmaxvalue;
			this.DialogResult	= DialogResult.Cancel;
		}

		private void cmbTypes_SelectIndexChanged(object sender, EventArgs e)
		{			
			// Keys with none of the 0xF0 bits set hide the length box and show EU. Any other key
			// shows the length box instead.
			if(((int)cmbTypes.SelectedItem & 0xF0) == 0)
			{
				if((0xFF & (int)cmbTypes.SelectedItem) == (int)Pin.Types.Structure)
				{
					txtLen.Value=m_project.GetStructure(cmbTypes.SelectedText).Len();
				}
				else
				{
					// For non-structure types, the length comes from the per-type table indexed by
					// the low byte.
					txtLen.Text	= Pin.TypeLen[0xFF & (int)((Pin.Types)cmbTypes.SelectedItem)].ToString();
				}
				lblLen.Visible  = false;
				txtLen.Visible   = false;
				btnEU.Visible	= true;
					
				// Choosing a new type loads that type's default limits. Switching back to the
				// original type brings back the limits the variable had when the dialog opened.
				if(m_originaltype != (Pin.Types)(0xFF & (int)cmbTypes.SelectedItem))
				{
					m_variable.MinValue	= Pin.MinValues[0xFF & (int)((Pin.Types)cmbTypes.SelectedItem)];
					m_variable.MaxValue	= Pin.MaxValues[0xFF & (int)((Pin.Types)cmbTypes.SelectedItem)];
				}
				else
				{
					m_variable.MinValue = m_originalminvalue;
					m_variable.MaxValue = m_originalmaxvalue;
				}
			}
			else
			{		
				txtLen.Visible   = true;
				lblLen.Visible  = true;
				btnEU.Visible	= false;
			}			
		}

		private void btnEU_Click(object sender, System.EventArgs e)
		{
			// The type is synced to the current selection so the EU dialog works on the selected
			// type. Cancel later reverts this change.
			if(m_variable.Type != (Pin.Types)(0xFF & (int)cmbTypes.SelectedItem))
			{
				m_variable.Type = (Pin.Types)(0xFF & (int)cmbTypes.SelectedItem);
			}
			UIEUVariable  uiAV	= new UIEUVariable(m_variable);
			uiAV.ShowDialog(this);
		}
	}
}
