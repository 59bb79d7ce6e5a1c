/*
 * Attributes that describe how a class's properties or fields appear as editable entries. A
 * class-level attribute names a schema resource. A base field attribute holds the shared
 * description resource, display order, group, RTF help text, description and read-only flag, and
 * text, combo and button variants extend it. Display order is either passed in or drawn from a
 * static counter shared by every FieldAttribute. An explicit order also resets that counter, so
 * the numbers that counter-based combo attributes receive depend on the sequence in which
 * attribute instances are constructed.
 */
using System;

namespace RalroVio.Controls
{
	/// <summary>
	/// Can be applied several times to one class, and derived classes do not inherit it.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
	public class FieldSchemaAttribute : System.Attribute
	{
		/// <summary>
		/// Risorsa che contiene lo schema del campo
		/// </summary>
		private string m_resourceSchema;
		/// <summary>
		/// Read-only; its value comes only from the constructor argument.
		/// </summary>
		public string ResourceSchema
		{
			get { return m_resourceSchema; }
		}


		public FieldSchemaAttribute(string resourceSchema)
		{
			m_resourceSchema = resourceSchema;
		}
	}

	/// <summary>
	/// Attributo base
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
	public class FieldAttribute : System.Attribute
	{
		/// <summary>
		/// Costruttore
		/// </summary>
		public FieldAttribute() { ; }

		/// <summary>
		/// Modificatori
		/// </summary>
		public enum Modifiers
		{
			TEXT,
			COMBO,
		}

		/// <summary>
		/// Risorsa che contiene la descrizione del campo
		/// </summary>
		protected string m_resource;
		public string Resource
		{
			get { return m_resource; }
		}


		/// <summary>
		/// Ordine visualizzazoine
		/// </summary>
		protected int m_Order;
		/// <summary>
		/// Either the explicit value given to a combo constructor or the next value of
		/// m_OrderCounter; zero when neither is used.
		/// </summary>
		public int Order
		{
			get { return m_Order; }
		}

		/// <summary>
		/// Contatore ordine di visualizzazione
		/// </summary>
		protected static int m_OrderCounter = 0;

		// Gruppo di visualizzazione
		protected string m_GroupName;
		public string GroupName
		{
			get { return m_GroupName; }
		}


		/// <summary>
		/// Descrivo la risorsa RTF
		/// </summary>
		protected string m_HelpString;
		public string HelpString
		{
			get { return m_HelpString; }
			set
			{
				// A value that already starts with the RTF header is kept as given; a null value
				// throws on the Length check, and an empty one is wrapped.
				if (value.Length >= 11 && value.Substring(0, 11) == @"{\rtf1\ansi")
				{
					m_HelpString = value;
				}
				else
				{
					// For example "Name" is stored as {\rtf1\ansi \b0Name} and an empty string as
					// {\rtf1\ansi \b0}.
					m_HelpString = @"{\rtf1\ansi \b0" + value + "}";
				}
			}
		}


		/// <summary>
		/// Descrizione del campo
		/// </summary>
		protected string m_Description;
		public string Description
		{
			get { return m_Description; }
		}

		/// <summary>
		/// Indica se il campo può essere modificato
		/// </summary>
		protected bool m_Readonly;
		public bool Readonly
		{
			get { return m_Readonly; }
		}
	}

	/// <summary>
	/// Attributo per il tipo TEXT
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
	public class FieldTextAttribute : FieldAttribute
	{
		/// <summary>
		/// Filtro
		/// </summary>
		private ExTextBox.Filters m_filter;
		public ExTextBox.Filters Filter
		{
			get { return m_filter; }
		}

		/// <summary>
		/// Massimo caratteri
		/// </summary>
		private int m_maxChars;
		public int MaxChars
		{
			get { return m_maxChars; }
		}

		/// <summary>
		/// Indica se nasconde il campo nella property grid
		/// </summary>
		private bool m_hide;
		public bool Hide
		{
			get { return m_hide; }
		}

		private bool m_readonly;
		/// <summary>
		/// Hides the base property: read through a FieldAttribute reference you get the base
		/// m_Readonly, which no constructor here sets, so it stays false; read through a
		/// FieldTextAttribute reference you get the value passed to the five-argument constructor.
		/// </summary>
		public new bool Readonly
		{
			get { return m_readonly; }
		}

		/// <summary>
		/// No filter and a 32767-character limit; hide and read-only stay false, Order is 0 and
		/// GroupName is null.
		/// </summary>
		public FieldTextAttribute(string resource)
		{
			m_filter = ExTextBox.Filters.NONE;
			m_resource = resource;
			m_maxChars = 32767;
		}

		public FieldTextAttribute(string resource, ExTextBox.Filters filter, int maxChars)
		{
			m_filter = filter;
			m_resource = resource;
			m_maxChars = maxChars;
			m_readonly = false;
		}

		/// <summary>
		/// Only this overload sets hide and read-only.
		/// </summary>
		public FieldTextAttribute(string resource, ExTextBox.Filters filter, int maxChars, bool hide, bool Readonly)
		{
			m_filter = filter;
			m_resource = resource;
			m_maxChars = maxChars;
			m_hide = hide;
			m_readonly = Readonly;
		}

	}

	/// <summary>
	/// Attributo per il tipo Combo
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
	public class FieldComboAttribute : FieldAttribute
	{
		/// <summary>
		/// Button settings; m_btnWidth stays 0 unless the button overload or the btnWidth setter
		/// assigns it.
		/// </summary>
		private bool m_HasButton;
		private string m_btnText;
		private int m_btnWidth;

		/// <summary>
		/// Contenuto dellla Combo
		/// </summary>
		private string[] m_DisplayStrings;
		public string[] DisplayStrings
		{
			get { return m_DisplayStrings; }
			set { m_DisplayStrings = value; }
		}

		public bool HasButton
		{
			get { return m_HasButton; }
			set { m_HasButton = value; }
		}

		public int btnWidth
		{
			get { return m_btnWidth; }
			set { m_btnWidth = value; }
		}
		public string btnText
		{
			get { return m_btnText; }
			set { m_btnText = value; }
		}

		/// <summary>
		/// Valori associati alla combo
		/// </summary>
		private object[] m_Values;
		public object[] Values
		{
			get { return m_Values; }
			set { m_Values = value; }
		}



		public FieldComboAttribute(string resource)
		{
			m_resource = resource;
		}

		/// <summary>
		/// Sets the shared counter to Order, so the next counter-based combo gets Order+1: Order 5
		/// here makes the next one 6. The help text passes through the HelpString setter and is
		/// wrapped in RTF.
		/// </summary>
		public FieldComboAttribute(int Order, string GroupName, string Description,
			string[] DisplayStrings, object[] Values, string helpstring)
		{
			FieldAttribute.m_OrderCounter = Order;
			m_Description = Description;
			m_GroupName = GroupName;
			m_Order = Order;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			this.HelpString = helpstring;

			this.m_HasButton = false;
			m_btnText = "";
		}

		/// <summary>
		/// Same as the overload above, plus the button caption and width.
		/// </summary>
		public FieldComboAttribute(int Order, string GroupName, string Description,
			string[] DisplayStrings, object[] Values, string helpstring,
			bool HasButton, string ButtonText, int ButtonWidth)
		{
			FieldAttribute.m_OrderCounter = Order;
			m_Description = Description;
			m_GroupName = GroupName;
			m_Order = Order;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			this.HelpString = helpstring;

			this.m_HasButton = true;
			m_btnText = ButtonText;
			m_btnWidth = ButtonWidth;
		}

		/// <summary>
		/// Takes the next counter value, incrementing before assigning: with the counter at 0 the
		/// first such attribute gets Order 1. btnText stays null here, not "".
		/// </summary>
		public FieldComboAttribute(string GroupName, string Description,
			string[] DisplayStrings, object[] Values, string helpstring)
		{
			m_Description = Description;
			m_GroupName = GroupName;
			FieldAttribute.m_OrderCounter++;
			m_Order = FieldAttribute.m_OrderCounter;
			m_Values = Values;
			m_DisplayStrings = DisplayStrings;
			this.HelpString = helpstring;
		}


	}

	/// <summary>
	/// Attributo per il tipo Button
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
	public class FieldButtonAttribute : FieldAttribute
	{
		/// <summary>
		/// Sets only the description resource; order, group and help stay at their defaults.
		/// </summary>
		public FieldButtonAttribute(string resource)
		{
			m_resource = resource;
		}
	}
}
