/*
 * Makes the control look up its default style by its own type.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Designer.Editing
{
	public class SizeChrome : Control 
	{
		static SizeChrome()
		{
			DefaultStyleKeyProperty.OverrideMetadata(typeof(SizeChrome), 
				new FrameworkPropertyMetadata(typeof(SizeChrome)));
		}
	}
}
