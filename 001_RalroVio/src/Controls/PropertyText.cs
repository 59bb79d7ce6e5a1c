/*
 * Attribute marking a field or property for text entry, carrying an ExTextBox filter and a
 * character limit on top of the base descriptive data.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;


namespace RalroVio.Controls
{
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple=true)]
	public class PropertyText : Property
	{
		private ExTextBox.Filters m_Filter;
		public ExTextBox.Filters Filter {
			get {
				return m_Filter;
			}
		}

		private int m_MaxChars;
		public int MaxChars {
			get {
				return m_MaxChars;
			}
		}

		public PropertyText(int Order, string GroupName, string Description, ExTextBox.Filters filter, int MaxChars,string HelpString)
		{
			PropertyText.m_OrderCounter = Order;
			m_Description = Description;
			m_GroupName = GroupName;
			m_Order = Order;
			m_Filter = filter;
			m_MaxChars = MaxChars;
			m_HelpString = HelpString;
		}
		/// <summary>
		/// Without an explicit order, the shared counter is incremented and taken, so this numbers
		/// on from the last order any Property subclass set.
		/// </summary>
		public PropertyText(string GroupName, string Description, ExTextBox.Filters filter, int MaxChars,string HelpString)
		{
			m_Description = Description;
			m_GroupName = GroupName;
			PropertyText.m_OrderCounter++;
			m_Order = PropertyText.m_OrderCounter;
			m_Filter = filter;
			m_MaxChars = MaxChars;
			m_HelpString = HelpString;
		}


	}
}
