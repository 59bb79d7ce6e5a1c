/*
 * Base attribute for fields or properties shown in a property editor. It holds group, description,
 * help text, a read-only flag and display order, which subclass constructors fill in.
 */
using System;
using System.Windows.Forms;


namespace RalroVio.Controls
{
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple=true)]
	public class Property : System.Attribute
	{

		public enum Modifiers 
		{
			TEXT,
			COMBO,
		};

		protected string m_GroupName;
		protected string m_Description;
		protected bool m_Readonly;
		protected string m_HelpString;
		protected int m_Order;
		/// <summary>
		/// Static, so one counter is shared by every subclass and feeds their automatic order
		/// numbers.
		/// </summary>
		protected static int m_OrderCounter;
		public int Order {
			get {
				return m_Order;
			}
		}
		public string GroupName {
			get {
				return m_GroupName;
			}
		}
		public string HelpString {
			get {
				return m_HelpString;
			}
		}
		public string Description {
			get {
				return m_Description;
			}
		}
		public bool Readonly {
			get {
				return m_Readonly;
			}
		}



		public Property()
		{
		
		}
	}
}
