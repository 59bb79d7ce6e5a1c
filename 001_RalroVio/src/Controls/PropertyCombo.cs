/*
 * Attribute marking a field or property for editing through a choice list, holding an array of
 * display strings and an array of values, optionally with a side button of given text and width.
 * Order numbers come from the counter shared with the other Property attributes. A constructor
 * given an explicit Order also resets that counter to it. The constructor without one increments
 * the counter and takes the result, so after an explicit Order of 5 the next two counterless
 * attributes constructed get 6 and 7.
 */
using System;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple=true)]
	public class PropertyCombo : Property
	{
		private string[] m_DisplayStrings;
		public string[] DisplayStrings {
			get {
				return m_DisplayStrings;
			}
			set {
				m_DisplayStrings = value;
			}
		}
		private object[] m_Values;

		private bool m_HasButton;
		public bool HasButton {
			get {
				return m_HasButton;
			}
			set {
				m_HasButton = value;
			}
		}
		private int m_btnWidth;
		public int btnWidth {
			get {
				return m_btnWidth;
			}
			set {
				m_btnWidth = value;
			}
		}
		private string m_btnText;
		public string btnText {
			get {
				return m_btnText;
			}
			set {
				m_btnText = value;
			}
		}


		public object[] Values {
			get {
				return m_Values;
			}
			set {
				m_Values = value;
			}
		}

		public PropertyCombo(int Order, string GroupName, string Description, string [] DisplayStrings, object [] Values,string HelpString)
		{
			PropertyCombo.m_OrderCounter = Order;
			m_Description = Description;
			m_GroupName = GroupName;
			m_Order = Order;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			m_HelpString = HelpString;
			m_HasButton = false;
			m_btnText = "";
		}

		public PropertyCombo(int Order, string GroupName, string Description,
			string[] DisplayStrings, object[] Values, string HelpString,
			bool HasButton,string ButtonText,int ButtonWidth)
		{
			PropertyCombo.m_OrderCounter = Order;
			m_Description = Description;
			m_GroupName = GroupName;
			m_Order = Order;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			m_HelpString = HelpString;
			m_HasButton = true;
			m_btnText = ButtonText;
			m_btnWidth = ButtonWidth;
		}

		/// <summary>
		/// HasButton stays at its default false, and no button text or width is set here.
		/// </summary>
		public PropertyCombo(string GroupName, string Description, string [] DisplayStrings, object [] Values,string HelpString)
		{
			m_Description = Description;
			m_GroupName = GroupName;
			PropertyCombo.m_OrderCounter++;
			m_Order = PropertyCombo.m_OrderCounter;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			m_HelpString = HelpString;
		}



		
	}
}
