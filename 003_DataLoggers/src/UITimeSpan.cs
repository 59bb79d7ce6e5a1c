using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataLoggers
{
	/// <summary>
	/// Shows the time range a logger holds (first and last record, samples held out of its size)
	/// and asks how much of it to read, counted back from the last record. It starts at the whole
	/// range; TimeSpan is the choice.
	/// </summary>
	public class UITimeSpan : Form
	{
		private Label lblRange;
		private Label lblSpan;
		private NumericUpDown nudMinutes;
		private Button btnOk;
		private Button btnCancel;

		public UITimeSpan(object begin, object end, int samples, int size)
		{
			double minutes = Math.Ceiling(DataLoggerManager.TimeDifference(end, begin) / 60000.0 * 100) / 100;

			lblRange = new Label();
			lblRange.Location = new Point(8, 8);
			lblRange.Size = new Size(300, 48);
			lblRange.Text = "Dal: " + begin + "\nAl: " + end + "\nCampioni: " + samples + " / " + size;

			lblSpan = new Label();
			lblSpan.Location = new Point(8, 64);
			lblSpan.Size = new Size(140, 20);
			lblSpan.Text = "Leggi gli ultimi (minuti)";

			nudMinutes = new NumericUpDown();
			nudMinutes.Location = new Point(152, 62);
			nudMinutes.Size = new Size(100, 20);
			nudMinutes.DecimalPlaces = 2;
			nudMinutes.Maximum = (decimal)Math.Max(minutes, 0);
			nudMinutes.Value = nudMinutes.Maximum;

			btnOk = new Button();
			btnOk.Text = "OK";
			btnOk.Location = new Point(152, 96);
			btnOk.DialogResult = DialogResult.OK;

			btnCancel = new Button();
			btnCancel.Text = "Annulla";
			btnCancel.Location = new Point(232, 96);
			btnCancel.DialogResult = DialogResult.Cancel;

			Controls.AddRange(new Control[] { lblRange, lblSpan, nudMinutes, btnOk, btnCancel });
			AcceptButton = btnOk;
			CancelButton = btnCancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Text = "Intervallo da leggere";
			ClientSize = new Size(316, 128);
			StartPosition = FormStartPosition.CenterParent;
		}

		public TimeSpan TimeSpan
		{
			get { return TimeSpan.FromMinutes((double)nudMinutes.Value); }
		}
	}
}
