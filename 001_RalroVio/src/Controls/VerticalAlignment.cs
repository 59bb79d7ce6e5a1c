namespace RalroVio.Controls
{
	/// <summary>
	/// Choices for placing content vertically.
	/// </summary>
	public enum VerticalAlignment {Top, Center, Bottom,
		// 006's names of the same places
		Middle = Center, MIDDLE = Center, TOP = Top, Near = Top, Header = Top, Botton = Bottom}
}
