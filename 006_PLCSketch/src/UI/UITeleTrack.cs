using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Edits one track of a tele-trend: the OPC item it samples, its dead band, whether a change
	/// triggers a sample and whether it is digital. The column is written only on OK.
	/// </summary>
	public class UITeleTrack : Form
	{
		private SelriVo.DataLogger.TrendColumnBase m_column;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private exButton btnBrowse;
		internal ExTextBox txtItemID;
		internal ExTextBox txtFilter;
		private Checker chkTrigger;
		private Checker chkDigital;
		/// <summary>Next free row for the controls a derived dialog adds.</summary>
		protected int m_nextTop = 110;

		public UITeleTrack(SelriVo.DataLogger.TrendColumn column) : this((SelriVo.DataLogger.TrendColumnBase)column)
		{
		}

		protected UITeleTrack(SelriVo.DataLogger.TrendColumnBase column)
		{
			InitializeComponent();
			m_column = column;
			txtItemID.Text = column.ItemID;
			txtFilter.Text = column.ValueFilter.ToString(CultureInfo.InvariantCulture);
			chkTrigger.Checked = column.IsTrigger;
			chkDigital.Checked = column.IsDigital;
		}

		/// <summary>Adds a labelled text box in the next free row, for a derived dialog.</summary>
		protected ExTextBox AddField(string caption, string value)
		{
			Label lbl = new Label();
			lbl.Text = caption;
			lbl.Location = new Point(10, m_nextTop + 3);
			lbl.Size = new Size(110, 16);
			ExTextBox txt = new ExTextBox();
			txt.Filter = ExTextBox.Filters.Any;
			txt.BorderStyle = BorderStyle.FixedSingle;
			txt.Location = new Point(125, m_nextTop);
			txt.Size = new Size(260, 20);
			txt.Text = value ?? "";
			this.Controls.Add(lbl);
			this.Controls.Add(txt);
			m_nextTop += 28;
			this.ClientSize = new Size(this.ClientSize.Width, m_nextTop + panBottom.Height + 10);
			return txt;
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			UISelectVariable uiSelect = new UISelectVariable();
			if (uiSelect.ShowDialog(this) == DialogResult.OK)
				txtItemID.Text = uiSelect.OPCPath;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			double filter;
			if (!double.TryParse(txtFilter.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out filter))
			{
				txtFilter.Focus();
				this.DialogResult = DialogResult.None;
				return;
			}
			m_column.ItemID = txtItemID.Text;
			m_column.ValueFilter = filter;
			m_column.IsTrigger = chkTrigger.Checked;
			m_column.IsDigital = chkDigital.Checked;
			OnSave(m_column);
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>Writes the fields a derived dialog adds; called on OK after the common ones.</summary>
		protected virtual void OnSave(SelriVo.DataLogger.TrendColumnBase column)
		{
		}

		private void InitializeComponent()
		{
			this.panBottom = new TitleBar();
			this.btnOK = new exButton();
			this.btnCancel = new exButton();
			this.btnBrowse = new exButton();
			this.txtItemID = new ExTextBox();
			this.txtFilter = new ExTextBox();
			this.chkTrigger = new Checker();
			this.chkDigital = new Checker();
			Label lblItem = new Label();
			Label lblFilter = new Label();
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
			lblItem.Text = "Item ID";
			lblItem.Location = new Point(10, 13);
			lblItem.Size = new Size(110, 16);
			this.txtItemID.Filter = ExTextBox.Filters.Any;
			this.txtItemID.BorderStyle = BorderStyle.FixedSingle;
			this.txtItemID.Location = new Point(125, 10);
			this.txtItemID.Size = new Size(230, 20);
			this.btnBrowse.Caption = "...";
			this.btnBrowse.Location = new Point(360, 9);
			this.btnBrowse.Size = new Size(25, 22);
			this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
			lblFilter.Text = "Filtro valore";
			lblFilter.Location = new Point(10, 41);
			lblFilter.Size = new Size(110, 16);
			this.txtFilter.Filter = ExTextBox.Filters.DoublePositive;
			this.txtFilter.BorderStyle = BorderStyle.FixedSingle;
			this.txtFilter.Location = new Point(125, 38);
			this.txtFilter.Size = new Size(80, 20);
			this.chkTrigger.Caption = "Trigger";
			this.chkTrigger.Location = new Point(125, 64);
			this.chkTrigger.Size = new Size(120, 18);
			this.chkDigital.Caption = "Digitale";
			this.chkDigital.Location = new Point(125, 86);
			this.chkDigital.Size = new Size(120, 18);
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(395, 160);
			this.Controls.Add(lblItem);
			this.Controls.Add(this.txtItemID);
			this.Controls.Add(this.btnBrowse);
			this.Controls.Add(lblFilter);
			this.Controls.Add(this.txtFilter);
			this.Controls.Add(this.chkTrigger);
			this.Controls.Add(this.chkDigital);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Traccia";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
