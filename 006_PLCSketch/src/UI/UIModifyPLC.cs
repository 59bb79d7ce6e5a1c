/*
 * Edits one PLC's code, name, remark, area, IP address, port and SCADA channel. The constructor
 * copies the PLC's values into the fields, and OK writes them back. OK refuses codes 0 and 255,
 * and any code or name already used by another PLC in the project. In modify mode it also renames
 * the PLC's folder, carries a code change into the project, and refreshes the main form. Advanced
 * opens a properties form chosen by the current PLC's type; most types need a login first.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Forms;
using RalroVio.Controls;
using PLCSketch.Resources;


namespace PLCSketch.UI
{
	public class UIModifyPLC : Form
	{
		private Container components = null;
		private Label lblUIModifyPLC;
		internal ExTextBox txtCode;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private Label label1;
		private Label label2;
		internal ExTextBox txtName;
		private Checker chkOldCode;
		internal ExTextBox txtRemark;
		private Label label3;
		protected exButton btnAdvanced;
		/// <summary>
		/// The PLC being edited; OK writes the fields straight back into this object.
		/// </summary>
		private PLC m_plc;
		private SelectBox cmbAreas;
		private System.Windows.Forms.Label label4;
		internal RalroVio.Controls.ExTextBox txtIP;
		private Label label5;
		private Label label6;
		internal RalroVio.Controls.ExTextBox txtPort;
		private Label label7;
		internal RalroVio.Controls.ExTextBox txtScadaChannel;
		/// <summary>
		/// True takes the OK path that renames the folder, propagates code changes and refreshes
		/// the main form; false only stores the fields.
		/// </summary>
		bool m_modify;

		public UIModifyPLC(PLC plc, bool modify)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_plc = plc;
			m_modify = modify;
			// The checkbox starts unchecked, so by default OK also records the accepted code as
			// LastWrittenCode.
			chkOldCode.Caption = string.Format(App.Resources.GetString("STRING_PLC_USEOLDCODE"), m_plc.Code);
			chkOldCode.Checked = false;

			txtCode.Filter = ExTextBox.Filters.Number;
			txtName.Filter = ExTextBox.Filters.Name;

			txtName.MaxLength = 50;
			txtCode.MaxLength = 2;

			txtCode.Leave += new EventHandler(txtCode_Leave);
			txtName.Focus();

			txtCode.Value = m_plc.Code;
			txtName.Text = m_plc.Name;
			txtRemark.Text = m_plc.Remark;

			txtScadaChannel.Filter = ExTextBox.Filters.Positive;
			txtScadaChannel.MaxLength = 1;
			txtScadaChannel.Text = plc.ScadaChannel.ToString();
			
			txtIP.Enabled = false;
			txtPort.Enabled = false;

			txtIP.Enabled = true;
			txtPort.Enabled = true;
			txtIP.Text = plc.IPAddress;
			txtPort.Value = plc.Port;

			// The first entry has an empty value, so a PLC whose Area is "" selects the global
			// area.
			cmbAreas.AddItem("", ResStrings.STRING_GLOBALAREA);
			foreach (Area area in App.CurrentProject.AreasConfiguration.Areas)
				cmbAreas.AddItem(area.Name, area.Name);
				
			

			cmbAreas.SelectedItem = m_plc.Area;

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null ) components.Dispose();
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIModifyPLC));
			this.txtCode = new RalroVio.Controls.ExTextBox();
			this.lblUIModifyPLC = new System.Windows.Forms.Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnAdvanced = new RalroVio.Controls.exButton();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.txtName = new RalroVio.Controls.ExTextBox();
			this.chkOldCode = new RalroVio.Controls.Checker();
			this.txtRemark = new RalroVio.Controls.ExTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbAreas = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
			this.txtIP = new RalroVio.Controls.ExTextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.txtPort = new RalroVio.Controls.ExTextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtScadaChannel = new RalroVio.Controls.ExTextBox();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtCode
			// 
			this.txtCode.AcceptsTab = true;
			this.txtCode.BackColor = System.Drawing.SystemColors.Window;
			this.txtCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtCode.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtCode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtCode, "txtCode");
			this.txtCode.Name = "txtCode";
			this.txtCode.TabStop = false;
			this.txtCode.Value = "";
			// 
			// lblUIModifyPLC
			// 
			resources.ApplyResources(this.lblUIModifyPLC, "lblUIModifyPLC");
			this.lblUIModifyPLC.Name = "lblUIModifyPLC";
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnAdvanced);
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
			// btnAdvanced
			// 
			resources.ApplyResources(this.btnAdvanced, "btnAdvanced");
			this.btnAdvanced.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdvanced.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnAdvanced.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnAdvanced.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnAdvanced.Caption = "Avanzate...";
			this.btnAdvanced.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnAdvanced.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnAdvanced.ForeColor = System.Drawing.Color.White;
			this.btnAdvanced.Image = global::PLCSketch.Properties.Resources.chiave;
			this.btnAdvanced.Name = "btnAdvanced";
			this.btnAdvanced.Radius = 9;
			this.btnAdvanced.TrasparentColor = System.Drawing.Color.Purple;
			this.btnAdvanced.Click += new System.EventHandler(this.btnAdvanced_Click);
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
			this.btnOK.Image = global::PLCSketch.Properties.Resources.check2;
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
			this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// txtName
			// 
			this.txtName.AcceptsTab = true;
			this.txtName.BackColor = System.Drawing.SystemColors.Window;
			this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.TabStop = false;
			this.txtName.Value = "";
			// 
			// chkOldCode
			// 
			this.chkOldCode.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chkOldCode.Caption = "Utilizza il vecchio codice 234 per la prima scrittura";
			this.chkOldCode.Checked = false;
			this.chkOldCode.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkOldCode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkOldCode, "chkOldCode");
			this.chkOldCode.Name = "chkOldCode";
			this.chkOldCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// txtRemark
			// 
			this.txtRemark.AcceptsTab = true;
			this.txtRemark.BackColor = System.Drawing.SystemColors.Window;
			this.txtRemark.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtRemark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtRemark.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtRemark.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtRemark, "txtRemark");
			this.txtRemark.Name = "txtRemark";
			this.txtRemark.TabStop = false;
			this.txtRemark.Value = "";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// cmbAreas
			// 
			this.cmbAreas.BackBorderColor = System.Drawing.Color.Black;
			this.cmbAreas.BackColor = System.Drawing.SystemColors.Window;
			this.cmbAreas.BackEndColor = System.Drawing.Color.White;
			this.cmbAreas.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbAreas.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbAreas.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbAreas.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbAreas.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbAreas.DrawBorder = true;
			this.cmbAreas.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbAreas, "cmbAreas");
			this.cmbAreas.MaxItems = 8;
			this.cmbAreas.Name = "cmbAreas";
			this.cmbAreas.Radius = 0;
			this.cmbAreas.SelectedIndex = -1;
			this.cmbAreas.SelectedItem = null;
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// txtIP
			// 
			this.txtIP.AcceptsTab = true;
			this.txtIP.BackColor = System.Drawing.SystemColors.Window;
			this.txtIP.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtIP.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtIP.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtIP, "txtIP");
			this.txtIP.Name = "txtIP";
			this.txtIP.TabStop = false;
			this.txtIP.Value = "";
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			// 
			// txtPort
			// 
			this.txtPort.AcceptsTab = true;
			this.txtPort.BackColor = System.Drawing.SystemColors.Window;
			this.txtPort.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtPort.Filter = RalroVio.Controls.ExTextBox.Filters.PositiveInteger;
			this.txtPort.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtPort, "txtPort");
			this.txtPort.Name = "txtPort";
			this.txtPort.TabStop = false;
			this.txtPort.Value = ((ushort)(0));
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			// 
			// txtScadaChannel
			// 
			this.txtScadaChannel.AcceptsTab = true;
			this.txtScadaChannel.BackColor = System.Drawing.SystemColors.Window;
			this.txtScadaChannel.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtScadaChannel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtScadaChannel.Filter = RalroVio.Controls.ExTextBox.Filters.PositiveInteger;
			this.txtScadaChannel.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtScadaChannel, "txtScadaChannel");
			this.txtScadaChannel.Name = "txtScadaChannel";
			this.txtScadaChannel.TabStop = false;
			this.txtScadaChannel.Value = ((ushort)(0));
			// 
			// UIModifyPLC
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.txtScadaChannel);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.txtPort);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.txtIP);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbAreas);
			this.Controls.Add(this.txtRemark);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.chkOldCode);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lblUIModifyPLC);
			this.Controls.Add(this.txtCode);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIModifyPLC";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void btnOK_Click(object sender, EventArgs e)
		{
			// The switch and every later assignment use this parsed byte, not the raw field text.
			byte b = Convert.ToByte(txtCode.Value);
			m_plc.Area = (string)cmbAreas.SelectedItem;
			

			// Area, channel, IP and port are stored before the code is checked, so they stay
			// applied even when the code is then refused.
			m_plc.ScadaChannel = (int)txtScadaChannel.Value;

			//START Patch for DDC+ change code
			m_plc.IPAddress = txtIP.Text;
			m_plc.Port = (ushort)txtPort.Value;	
			
			// A compact DDC whose first board is a SmartBoard gets that board's slot set to the
			// typed code.
			if (m_plc is DDCCompact && m_plc.Boards.Count > 0 && m_plc.Boards.boardslist[0] is SmartBoard)
				((SmartBoard)m_plc.Boards.boardslist[0]).Slot = b;
			//END Patch for DDC+ change code
			

			switch(b)
			{
				// Nothing below this point runs for 0 or 255; focus goes back to the code field.
				case 0:
				case 255:
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLC_MODIFY_BADCODE"), txtCode.Value, m_plc.Code), App.Resources.GetString("MESSAGE_CAPTION_PLC_MODIFY"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
					txtCode.Focus();
					break;
				default:
					// Every other PLC is compared. Example: typing 5 when another PLC already has
					// code 5 is refused, unless this PLC is a slave compact DDC. A duplicate name
					// is always refused.
					foreach (PLC plc in m_plc.Project.PLCs)
					{
						if (plc != m_plc && b == plc.Code)
						{
							if (!(m_plc is DDCCompact && (m_plc as DDCCompact).IsSlave()))
							{
								MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLC_MODIFY_CODE_ALREADYEXIST"), txtCode.Value, m_plc.Code), App.Resources.GetString("MESSAGE_CAPTION_PLC_MODIFY"), MessageBoxButtons.OK, MessageBoxIcon.Error);
								return;
							}
						}
						if (plc != m_plc && txtName.Text == plc.Name)
						{
							MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLC_MODIFY_NAME_ALREADYEXIST"), txtName.Text), App.Resources.GetString("MESSAGE_CAPTION_PLC_MODIFY"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
							return;
						}
					}
					if (m_modify == true)
					{
						string oldPath = m_plc.Path;
						// The target folder is the project path plus the new name. A failed move
						// returns before the code or name changes.
						string newPath = m_plc.Project.Path + "\\" + txtName.Text;
						if (newPath != oldPath)
						{
							try
							{
								Directory.Move(oldPath, newPath);
							}
							catch
							{
								MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLC_MODIFY_CANNOTRENAME"), m_plc.Name, txtName.Text), App.Resources.GetString("MESSAGE_CAPTION_PLC_MODIFY"), MessageBoxButtons.OK, MessageBoxIcon.Error);
								return;
							}
						}
						// A new code is carried into the master PLC setting and into
						// shared-variable sources, then each PLC adjusts to each variable.
						if (m_plc.Code != b)
						{
							if (m_plc.Project.CompilerSettings.MasterPLCCode == m_plc.Code)
								m_plc.Project.CompilerSettings.MasterPLCCode = b;
							foreach (SharedMemoryVariable var in m_plc.Project.SharedVariables.Variables)
							{
								if (var.Source == m_plc.Code)
									var.Source = b;

								foreach (PLC plc in m_plc.Project.PLCs)
									plc.AdjustChanges(var, true);
							}

							if (m_plc.Project.WPFProject != null)
							{
								// Child windows close before the WPF project is renumbered. Any
								// exception here is ignored, so the rest of the edit still goes
								// through.
								try
								{
									App.MainForm.CloseChildWindows();
									m_plc.Project.WPFProject.ChangePLCCode(b,m_plc.Code);
								}
								catch
								{									
								}
							}
						}
						
						m_plc.Code = b;
						// A stand-alone PLC with exactly one board keeps that board's slot equal
						// to its code.
						if (m_plc is StandAlonePLC && m_plc.Boards.Count == 1)
							((Board)m_plc.Boards.boardslist[0]).Slot = b;
						m_plc.Remark = txtRemark.Text;
						if (!chkOldCode.Checked)
							m_plc.LastWrittenCode = b;
						m_plc.Name = txtName.Text;
						//Patch 0208 preventing error while removing a board without populate hmi tree
						App.CurrentProject.UpdateHMITrees();

						App.MainForm.FillTele();
						App.MainForm.RefillTeleAllarm();
						this.DialogResult = DialogResult.OK;
					}
					else
					{
						// Without modify mode the fields are stored, with no folder rename,
						// propagation or refresh.
						m_plc.Code = b;
						m_plc.Remark = txtRemark.Text;
						if (!chkOldCode.Checked)
							m_plc.LastWrittenCode = b;
						m_plc.Name = txtName.Text;
						this.DialogResult = DialogResult.OK;
					}
					break;
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel; 			
		}

		private void txtCode_Leave(object sender, EventArgs e)
		{
		}

		private void btnAdvanced_Click(object sender, EventArgs e)
		{
			// This acts on the owner's current PLC rather than m_plc, and it needs the owner to be
			// a MainForm.
			PLC plc = ((MainForm)Owner).GetCurrentPLC();
			if (plc is DDCWce)
			{
				UIDDCWceProperties form = new UIDDCWceProperties(plc as DDCWce);
				form.ShowDialog();
				return;
			}
			if (plc is DDCCompact)
			{
				UIDDCCompactProperties form = new UIDDCCompactProperties((plc as DDCCompact).Boards.boardslist[0] as SmartBoard);
				form.ShowDialog();
				return;
			}

			// Other PLC types open their forms only after a login that matches both the PLC's
			// advanced username and its advanced password.
			Login loginForm = new Login();
			if (loginForm.ShowDialog(this) == DialogResult.OK)
			{
				if (loginForm.Password == plc.AdvancedPassword && loginForm.Username == plc.AdvancedUsername)
				{
					if (plc is StandAlonePLC)
					{
						UIAdvancedProperties form = new UIAdvancedProperties(plc, (BoardBase)plc.Boards.boardslist[0]);
						form.ShowDialog();
					}
					else
					{
						PLCSettingsForm form = new PLCSettingsForm(plc.Settings);
						// New settings are applied and pushed through UpdateSettings only when the
						// settings form returns OK.
						if (form.ShowDialog() == DialogResult.OK)
						{
							plc.Settings = form.Settings;
							plc.UpdateSettings();
						}
					}
				}
			}
		}
	}
}
