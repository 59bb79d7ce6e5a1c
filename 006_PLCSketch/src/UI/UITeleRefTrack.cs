using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.DataLogger;

namespace PLCSketch.UI
{
	/// <summary>
	/// Edits a reference line of a tele-trend: description, unit, format and its reference values.
	/// A month line gets one box per month; the values are stored as 12 numbers separated by ';'
	/// in invariant format (TrendColumnMonthLine.GetValues). The line is written only on OK.
	/// </summary>
	public class UITeleRefTrack : Form
	{
		private TrendColumnRefLine m_line;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private ExTextBox txtDescription;
		private ExTextBox txtUM;
		private ExTextBox txtFormat;
		private ExTextBox[] txtValues;
		private int m_top = 10;

		public UITeleRefTrack(TrendColumnRefLine line)
		{
			m_line = line;
			InitializeComponent();
			txtDescription.Text = line.DescriptionRef;
			txtUM.Text = line.UMRef;
			txtFormat.Text = line.Format;
			string[] values = (line.ReferenceValues ?? "").Split(';');
			if (values.Length == txtValues.Length)
				for (int i = 0; i < values.Length; i++)
					txtValues[i].Text = values[i];
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			string[] values = new string[txtValues.Length];
			for (int i = 0; i < txtValues.Length; i++)
			{
				double d;
				if (!double.TryParse(txtValues[i].Text, NumberStyles.Float, CultureInfo.InvariantCulture, out d))
				{
					txtValues[i].Focus();
					this.DialogResult = DialogResult.None;
					return;
				}
				values[i] = d.ToString(CultureInfo.InvariantCulture);
			}
			m_line.DescriptionRef = txtDescription.Text;
			m_line.UMRef = txtUM.Text;
			m_line.Format = txtFormat.Text;
			m_line.ReferenceValues = string.Join(";", values);
			this.DialogResult = DialogResult.OK;
		}

		private ExTextBox AddField(string caption, int width)
		{
			Label lbl = new Label();
			lbl.Text = caption;
			lbl.Location = new Point(10, m_top + 3);
			lbl.Size = new Size(110, 16);
			ExTextBox txt = new ExTextBox();
			txt.Filter = ExTextBox.Filters.Any;
			txt.BorderStyle = BorderStyle.FixedSingle;
			txt.Location = new Point(125, m_top);
			txt.Size = new Size(width, 20);
			this.Controls.Add(lbl);
			this.Controls.Add(txt);
			m_top += 26;
			return txt;
		}

		private void InitializeComponent()
		{
			this.panBottom = new TitleBar();
			this.btnOK = new exButton();
			this.btnCancel = new exButton();
			this.SuspendLayout();
			this.txtDescription = AddField("Descrizione", 260);
			this.txtUM = AddField("Unita' di misura", 80);
			this.txtFormat = AddField("Formato", 80);
			if (m_line is TrendColumnMonthLine)
			{
				this.txtValues = new ExTextBox[12];
				for (int i = 0; i < 12; i++)
					this.txtValues[i] = AddField(CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(i + 1), 80);
			}
			else
			{
				this.txtValues = new ExTextBox[] { AddField("Valore", 80) };
			}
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
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(395, m_top + 50);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Linea di riferimento";
			this.ResumeLayout(false);
		}
	}
}
