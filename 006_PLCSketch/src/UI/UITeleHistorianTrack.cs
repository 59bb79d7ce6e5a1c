using SelriVo.DataLogger;

namespace PLCSketch.UI
{
	/// <summary>
	/// Edits a tele-trend track read from a historian table: the common track fields of
	/// UITeleTrack plus the table, the value and quality columns and the column description.
	/// </summary>
	public class UITeleHistorianTrack : UITeleTrack
	{
		private RalroVio.Controls.ExTextBox txtTable;
		private RalroVio.Controls.ExTextBox txtValueColumn;
		private RalroVio.Controls.ExTextBox txtQualityColumn;
		private RalroVio.Controls.ExTextBox txtColumnDescription;

		public UITeleHistorianTrack(TrendHistorianColumn column) : base(column)
		{
			txtTable = AddField("Tabella", column.DBTable);
			txtValueColumn = AddField("Colonna valore", column.DBValueColumn);
			txtQualityColumn = AddField("Colonna qualita'", column.DBQualityColumn);
			txtColumnDescription = AddField("Descrizione", column.ColumnDescription);
		}

		protected override void OnSave(TrendColumnBase column)
		{
			TrendHistorianColumn col = (TrendHistorianColumn)column;
			col.DBTable = txtTable.Text;
			col.DBValueColumn = txtValueColumn.Text;
			col.DBQualityColumn = txtQualityColumn.Text;
			col.ColumnDescription = txtColumnDescription.Text;
		}
	}
}
