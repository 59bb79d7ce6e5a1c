namespace DataLoggers
{
	/// <summary>
	/// One entry of the filter combo of UIDataLogger: Name is shown, Value is the filter applied.
	/// Both are properties because the combo binds them through DisplayMember and ValueMember.
	/// </summary>
	public class FilterState
	{
		public FilterState(string name, UIDataLogger.Filters value)
		{
			Name = name;
			Value = value;
		}

		public string Name { get; private set; }
		public UIDataLogger.Filters Value { get; private set; }
	}
}
