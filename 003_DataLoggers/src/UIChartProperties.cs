using System;
using System.Windows.Forms;

namespace DataLoggers
{
	/// <summary>
	/// Edits the chart's browsable properties (titles, colours, grids, axis limits, autoscale)
	/// in a property grid; changes apply to the chart at once.
	/// </summary>
	public class UIChartProperties : Form
	{
		private PropertyGrid pgrChart;
		private Button btnOk;

		public UIChartProperties(Chart chart)
		{
			pgrChart = new PropertyGrid();
			pgrChart.Dock = DockStyle.Fill;
			pgrChart.SelectedObject = chart;

			btnOk = new Button();
			btnOk.Text = "OK";
			btnOk.Dock = DockStyle.Bottom;
			btnOk.DialogResult = DialogResult.OK;

			Controls.Add(pgrChart);
			Controls.Add(btnOk);
			AcceptButton = btnOk;
			Text = "Proprietà del grafico";
			ClientSize = new System.Drawing.Size(320, 440);
			StartPosition = FormStartPosition.CenterParent;
		}
	}
}
