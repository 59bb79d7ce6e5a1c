namespace RalroVio.Controls
{
	/// <summary>
	/// Choices for placing content vertically.
	/// </summary>
	public enum VerticalAlignment {Top, Center, Bottom}
}
