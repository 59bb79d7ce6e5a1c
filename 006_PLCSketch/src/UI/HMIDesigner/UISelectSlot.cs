using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.ConfigurationService;

namespace PLCSketch.UI.HMIDesigner
{
	/// <summary>
	/// Lets the user pick the plant slot of the SelriVo Server that the supervision project is
	/// uploaded to (UIExportWeb.GetSlots). Selected holds the chosen slot after OK.
	/// </summary>
	public class UISelectSlot : Form
	{
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private SelectBox cmbSlots;

		public PlantSlotDescriptor Selected
		{
			get { return cmbSlots.SelectedItem as PlantSlotDescriptor; }
		}

		public UISelectSlot(List<PlantSlotDescriptor> slots)
		{
			InitializeComponent();
			foreach (PlantSlotDescriptor slot in slots)
				cmbSlots.AddItem(slot, string.Format("{0} ({1})", slot.Description, slot.PlantID));
			if (slots.Count > 0)
				cmbSlots.SelectedIndex = 0;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			this.DialogResult = Selected == null ? DialogResult.None : DialogResult.OK;
		}

		private void InitializeComponent()
		{
			this.panBottom = new TitleBar();
			this.btnOK = new exButton();
			this.btnCancel = new exButton();
			this.cmbSlots = new SelectBox();
			Label lblSlot = new Label();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			this.panBottom.Dock = DockStyle.Bottom;
			this.panBottom.Height = 40;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.btnOK.Caption = "OK";
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(230, 8);
			this.btnOK.Size = new Size(75, 24);
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(310, 8);
			this.btnCancel.Size = new Size(75, 24);
			lblSlot.Text = "Impianto";
			lblSlot.Location = new Point(10, 13);
			lblSlot.Size = new Size(80, 16);
			this.cmbSlots.Location = new Point(95, 10);
			this.cmbSlots.Size = new Size(290, 21);
			this.cmbSlots.MaxItems = 8;
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(395, 85);
			this.Controls.Add(lblSlot);
			this.Controls.Add(this.cmbSlots);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Seleziona impianto";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
