
/*
 * Modal rename dialog for one Area: the constructor loads the area's current name into the text
 * box, and OK writes the new name back only when it is not blank and no other area in the current
 * project already uses it.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;
using System.ComponentModel;
using System.Drawing;
using SelriVo.Icons;

using PLCSketch.Resources;
namespace PLCSketch
{
	public class UIAreaProperties:Form
	{
		private Area m_area;
		private IContainer components;
		private TitleBar panBottom;
		private exButton btnOK;
		private exButton btnCancel;
		private Label lblRename;
		internal ExTextBox txtName;

		public UIAreaProperties(Area area) : base()
		{
			InitializeComponent();
			m_area = area;
			txtName.Text = area.Name;
			// Set after InitializeComponent, which sets the filter to NONE.
			txtName.Filter = ExTextBox.Filters.ONLY_NAME;

		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (txtName.Text.Trim() == "") return;
			bool found = false;
			foreach (Area a in App.CurrentProject.AreasConfiguration.Areas) {
				// The comparison ignores case and skips the edited area itself, so changing "Pump"
				// to "pump" on the same area is accepted.
				if (a != m_area && a.Name.ToLower() == txtName.Text.ToLower() ) {
					found = true;
					break;
				}
			}
			if (!found) {
				m_area.Name = txtName.Text;
				// Only this assignment closes the form on OK, because the designer sets
				// btnOK.DialogResult to None; a blank or duplicate name leaves the dialog open.
				DialogResult = DialogResult.OK;
			}
			else {
				// mostra messaggio aree già esistente
				MessageBox.Show(ResStrings.MESSAGE_AREAALREADYEXISTS, ResStrings.MESSAGE_CAPTION_AREA, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(UIAreaProperties));
			panBottom = new TitleBar();
			btnOK = new exButton();
			btnCancel = new exButton();
			lblRename = new Label();
			txtName = new ExTextBox();
			panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// panBottom
			// 
			panBottom.Angle = 45f;
			panBottom.Border = true;
			panBottom.BorderColor = SystemColors.ControlDarkDark;
			panBottom.Controls.Add(btnOK);
			panBottom.Controls.Add(btnCancel);
			resources.ApplyResources(panBottom, "panBottom");
			panBottom.EndColor = SystemColors.ControlLightLight;
			panBottom.ForeColor = Color.White;
			panBottom.HTextAlign = HorizontalAlignment.Left;
			panBottom.Name = "panBottom";
			panBottom.StartColor = SystemColors.ActiveBorder;
			panBottom.Title = null;
			panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			// 
			// btnOK
			// 
			resources.ApplyResources(btnOK, "btnOK");
			btnOK.BackColor = SystemColors.Control;
			btnOK.ButtonBorderColor = Color.FromArgb(112, 112, 112);
			btnOK.ButtonEndColor = Color.FromArgb(192, 192, 255);
			btnOK.ButtonStartColor = Color.FromArgb(0, 0, 192);
			btnOK.Caption = "Ok";
			btnOK.Cursor = Cursors.Hand;
			btnOK.DialogResult = DialogResult.None;
			btnOK.ForeColor = Color.White;
			btnOK.Image = Properties.Resources.check2;
			btnOK.Name = "btnOK";
			btnOK.Radius = 9;
			btnOK.TrasparentColor = Color.Purple;
			btnOK.Click += new EventHandler(btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(btnCancel, "btnCancel");
			btnCancel.BackColor = SystemColors.Control;
			btnCancel.ButtonBorderColor = Color.FromArgb(112, 112, 112);
			btnCancel.ButtonEndColor = Color.FromArgb(192, 192, 255);
			btnCancel.ButtonStartColor = Color.FromArgb(0, 0, 192);
			btnCancel.Caption = "Annulla";
			btnCancel.Cursor = Cursors.Hand;
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.ForeColor = Color.White;
			btnCancel.Image = Properties.Resources.croce2;
			btnCancel.Name = "btnCancel";
			btnCancel.Radius = 8;
			btnCancel.TrasparentColor = Color.Purple;
			btnCancel.Click += new EventHandler(btnCancel_Click);
			// 
			// lblRename
			// 
			resources.ApplyResources(lblRename, "lblRename");
			lblRename.Name = "lblRename";
			// 
			// txtName
			// 
			txtName.AcceptsTab = true;
			txtName.BackColor = SystemColors.Window;
			txtName.BorderColor = SystemColors.AppWorkspace;
			txtName.BorderStyle = BorderStyle.FixedSingle;
			txtName.Filter = ExTextBox.Filters.NONE;
			txtName.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(txtName, "txtName");
			txtName.Name = "txtName";
			txtName.TabStop = false;
			txtName.Value = "";
			// 
			// UIAreaProperties
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackColor = Color.White;
			this.ControlBox = false;
			this.Controls.Add(lblRename);
			this.Controls.Add(txtName);
			this.Controls.Add(panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Name = "UIAreaProperties";
			panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

	}
}
