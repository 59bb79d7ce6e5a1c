/*
 * Shows the public fields and properties of an object that carry a FieldAttribute as a grouped
 * two-column list, and edits them in place with one shared text box or select box. Setting Source
 * reads the object's type by reflection and builds GroupDescriptor and FieldDescriptor lists.
 * Group names, descriptions, help and combo lists come from the resource set named by the type's
 * FieldSchemaAttribute. OnPaint lays the fields out and records each one's rectangles, which mouse
 * hit-testing and SelectField then use to place the editor. Store copies the editor's content into
 * the selected descriptor's Value, Apply writes every Value back to the object, and Cancel
 * restores OriginalValue.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Reflection;
namespace RalroVio.Controls
{
	[ToolboxBitmap(typeof(FieldEditor),"FieldEditor.bmp")]
	[Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design",typeof(System.ComponentModel.Design.IDesigner))]
	public class FieldEditor : exPanel
	{
		/// <summary>
		/// Raised while Source loads, once for each combo field after its resource lists are read;
		/// the handler gets the descriptor and so can replace ValuesArray and TextArray before they
		/// are shown.
		/// </summary>
		public delegate void FillComboDelegate(object sender, FillComboEventArgs e);
		public delegate void StoreChangeDelegate(object sender, StoreChangeEventArgs e);
		public delegate void ButtonClickDelegate(object sender, EventButtonClickArgs e);
		public delegate void ObjectChangedDelegate(object sender, EventObjectChangedArgs e);

		/// <summary>
		/// The object being edited; when null only the help area is drawn and the Apply and Cancel
		/// buttons are hidden.
		/// </summary>
		private object				m_source;
		/// <summary>
		/// Groups keyed by their resource description; being a Hashtable, groups come out in hash
		/// order, not in member order.
		/// </summary>
		private Hashtable			m_groupDescriptors;
		/// <summary>
		/// Flat list of every field descriptor; m_selectedField indexes into it, and its order
		/// matches the order OnPaint draws fields in, because both walk m_groupDescriptors.Values
		/// the same way.
		/// </summary>
		private ArrayList			m_fieldDescriptors;

		private Font				m_groupFont;
		private SolidBrush			m_groupBrushColor;
		private Font				m_fieldFont;
		private string				m_helpTitle;
		private string				m_helpString;
		private SolidBrush			m_fieldBrushColor;
		private bool				m_help;

		private ExTextBox			txtModifier;

		/// <summary>
		/// Index of the field being edited in m_fieldDescriptors, or -1 when none is selected.
		/// </summary>
		private int					m_selectedField;
		/// <summary>
		/// When true, TextChanged and Leave on the editors skip Store, so values loaded or hidden
		/// by the code itself are not written back as user edits.
		/// </summary>
		private bool				m_avoidStore;
		private Image				m_helpImage;
		protected exButton				btnCancel;
		private exButton				btnApply;
		private SelectBox			cmbModifier;
		private System.Windows.Forms.RichTextBox txtHelp;
		/// <summary>
		/// Help area computed in the last OnPaint; SelectField invalidates it so the help of the
		/// newly selected field is drawn.
		/// </summary>
		private Rectangle			m_helpRectangle;
		/// <summary>
		/// True while SelectField refills cmbModifier, so Leave events raised during the refill do
		/// not call Store with a half-built list.
		/// </summary>
		private bool				cmbModifierFilling;
		private bool				m_showButtons;
		#region Constructor
		/// <summary>
		/// InitializeComponent must run first because the FieldFont setter below assigns fonts to
		/// txtModifier and cmbModifier.
		/// </summary>
		public FieldEditor()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();	// viene fatta per prima per settare il ContainerControl

			cmbModifierFilling = false;
			m_avoidStore = false;

			this.txtHelp.Enter +=new EventHandler(txtHelp_Enter);
			m_selectedField = -1;
			SetStyle(ControlStyles.ContainerControl,false);
			SetStyle(ControlStyles.ResizeRedraw,true);
			SetStyle(ControlStyles.UserPaint, true);

			m_groupFont = new Font("Arial",10,FontStyle.Bold);
			// Goes through the property so both editors get their own clone of the font; the
			// setter's dispose of the old font does nothing here, since the field is still null.
			FieldFont = new Font("Arial",8,FontStyle.Regular);

			m_showButtons = true;

			// The color getters read the brushes' Color, so these setters must run before any read
			// of GroupForeColor or FieldForeColor.
			GroupForeColor		= Color.Black;
			FieldForeColor	= Color.Black;

			m_titleImage		= null;

			m_help				= true;
			// Loaded from a manifest resource scoped to this control's type; it is drawn in the
			// lower right corner of the help area.
			m_helpImage			= new Bitmap(GetType(),"question.jpg");

			m_groupDescriptors = new Hashtable();
			m_fieldDescriptors	= new ArrayList();

			// Store runs on every text change, so the selected descriptor's Value follows the
			// typing and the buttons enable as soon as a value differs.
			txtModifier.TextChanged +=new EventHandler(txtModifier_TextChanged);
			btnApply.KeyDown +=new KeyEventHandler(btnApply_KeyDown);
			btnCancel.KeyDown +=new KeyEventHandler(btnCancel_KeyDown);
			this.Resize +=new EventHandler(FieldEditor_Resize);
		}
		#endregion
		#region InitializeComponent
		/// <summary>
		/// Creates the two hidden editors, the two disabled buttons and the read-only help box.
		/// TabStop is false on all of them, so keyboard movement between fields is done by
		/// Modifier_KeyDown and the buttons' KeyDown handlers rather than by the form's tab order.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FieldEditor));
			this.txtModifier = new ExTextBox();
			this.btnCancel = new exButton();
			this.btnApply = new exButton();
			this.cmbModifier = new SelectBox();
			this.txtHelp = new System.Windows.Forms.RichTextBox();
			this.SuspendLayout();
			// 
			// txtModifier
			// 
			this.txtModifier.AcceptsTab = true;
			this.txtModifier.AutoSize = false;
			this.txtModifier.BackColor = SystemColors.Window;
			this.txtModifier.BorderColor = SystemColors.Highlight;
			this.txtModifier.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtModifier.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtModifier.ForeColor = SystemColors.WindowText;
			this.txtModifier.Location = new System.Drawing.Point(40, 80);
			this.txtModifier.Name = "txtModifier";
			this.txtModifier.Size = new System.Drawing.Size(80, 16);
			this.txtModifier.TabIndex = 0;
			this.txtModifier.TabStop = false;
			this.txtModifier.Text = "exTextBox1";
			this.txtModifier.Value = "exTextBox1";
			this.txtModifier.Visible = false;
			this.txtModifier.WordWrap = false;
			this.txtModifier.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Modifier_KeyDown);
			this.txtModifier.Leave += new System.EventHandler(this.Modifier_Leave);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnCancel.BackColor = SystemColors.Window;
			this.btnCancel.ButtonBorderColor = Color.Black;
			this.btnCancel.ButtonEndColor = Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnCancel.Enabled = false;
			this.btnCancel.ForeColor = Color.White;
			this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
			this.btnCancel.Location = new System.Drawing.Point(104, 184);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 9;
			this.btnCancel.Size = new System.Drawing.Size(76, 30);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.TabStop = false;
			this.btnCancel.TrasparentColor = Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnApply
			// 
			this.btnApply.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnApply.BackColor = SystemColors.Window;
			this.btnApply.ButtonBorderColor = Color.Black;
			this.btnApply.ButtonEndColor = Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnApply.ButtonStartColor = Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnApply.Caption = "Applica";
			this.btnApply.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnApply.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnApply.Enabled = false;
			this.btnApply.ForeColor = Color.White;
			this.btnApply.Image = ((System.Drawing.Image)(resources.GetObject("btnApply.Image")));
			this.btnApply.Location = new System.Drawing.Point(8, 184);
			this.btnApply.Name = "btnApply";
			this.btnApply.Radius = 9;
			this.btnApply.Size = new System.Drawing.Size(76, 30);
			this.btnApply.TabIndex = 3;
			this.btnApply.TabStop = false;
			this.btnApply.TrasparentColor = Color.Purple;
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// cmbModifier
			// 
			this.cmbModifier.BackBorderColor = Color.Black;
			this.cmbModifier.BackColor = SystemColors.Window;
			this.cmbModifier.BackEndColor = Color.White;
			this.cmbModifier.BackStartColor = Color.LightGray;
			this.cmbModifier.BorderColor = Color.White;
			this.cmbModifier.ButtonBorderColor = Color.Black;
			this.cmbModifier.ButtonEndColor = Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.cmbModifier.ButtonStartColor = Color.FromArgb(((System.Byte)(64)), ((System.Byte)(64)), ((System.Byte)(64)));
			this.cmbModifier.DrawBorder = false;
			this.cmbModifier.ForeColor = SystemColors.WindowText;
			this.cmbModifier.Location = new System.Drawing.Point(32, 40);
			this.cmbModifier.MaxItems = 8;
			this.cmbModifier.Name = "cmbModifier";
			this.cmbModifier.Radius = 4;
			this.cmbModifier.SelectedIndex = -1;
			this.cmbModifier.SelectedItem = null;
			this.cmbModifier.Size = new System.Drawing.Size(192, 19);
			this.cmbModifier.TabIndex = 4;
			this.cmbModifier.TabStop = false;
			this.cmbModifier.Visible = false;
			this.cmbModifier.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Modifier_KeyDown);
			this.cmbModifier.Leave += new System.EventHandler(this.Modifier_Leave);
			// 
			// txtHelp
			// 
			this.txtHelp.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtHelp.Location = new System.Drawing.Point(144, 72);
			this.txtHelp.Name = "txtHelp";
			this.txtHelp.ReadOnly = true;
			this.txtHelp.TabIndex = 5;
			this.txtHelp.TabStop = false;
			this.txtHelp.Text = "";
			// 
			// FieldEditor
			// 
			this.Controls.Add((System.Windows.Forms.Control)this.txtHelp);
			this.Controls.Add((System.Windows.Forms.Control)this.cmbModifier);
			this.Controls.Add((System.Windows.Forms.Control)this.txtModifier);
			this.Controls.Add((System.Windows.Forms.Control)this.btnCancel);
			this.Controls.Add((System.Windows.Forms.Control)this.btnApply);
			this.Name = "FieldEditor";
			this.Size = new System.Drawing.Size(280, 224);
			this.ResumeLayout((false));

		}
		#endregion
		#region Events
		public event ButtonClickDelegate ButtonClick;
		public event ObjectChangedDelegate ObjectChanged;
		public event FillComboDelegate FillCombo;
		public event StoreChangeDelegate StoreChange;
		#endregion
		#region Properties
		/// <summary>
		/// Visualizza o meno l'help
		/// </summary>
		[Description("Visualizza o meno l'help")]
		[Browsable(true), DefaultValue(true)]
		public bool ShowButtons
		{
			get { return m_showButtons; }
			set { m_showButtons = value; this.Invalidate(); }
		}
		/// <summary>
		/// Visualizza o meno l'help
		/// </summary>
		[Description("Visualizza o meno l'help")]
		[Browsable(true), DefaultValue(true)]
		public bool Help
		{
			get { return m_help; }
			set { m_help = value; this.Invalidate(); }
		}
		/// <summary>
		/// stringa di help a sorgente nulla
		/// </summary>
		[Description("Stringa di help a sorgente nulla")]
		[Browsable(true), DefaultValue(true)]
		public string HelpString
		{
			get {return m_helpString;}
			set 
			{
				// A null value becomes an empty string. A string that already starts with the RTF
				// header is kept, and any other string is wrapped, e.g. "Hello" becomes
				// {\rtf1\ansi \b0Hello}, because OnPaint assigns it straight to txtHelp.Rtf.
				if (value == null)
				{
					m_helpString = "";
				}
				else 
					if (value.Length >= 11 && value.Substring(0,11) == @"{\rtf1\ansi")
					m_helpString = value;
				else
					m_helpString = @"{\rtf1\ansi \b0" + value + "}";
				this.Invalidate();
			}
		}
		/// <summary>
		/// stringa di titolo di help a sorgente nulla
		/// </summary>
		[Description("Stringa di titolo di help a sorgente nulla")]
		[Browsable(true), DefaultValue(true)]
		public string HelpTitle
		{
			get {return m_helpTitle;}
			set {m_helpTitle = value; this.Invalidate();}
		}
		/// <summary>
		/// Font del field
		/// </summary>
		[Description("Font del field")]
		[Browsable(true)]
		public Font FieldFont
		{
			get { return m_fieldFont; }
			// Font and brush properties take ownership. Setting one disposes the previous object
			// and Dispose releases the current one, so a caller should not pass a Font it still
			// uses elsewhere. The editors get clones so they stay valid after that dispose.
			set { if (m_fieldFont != null) m_fieldFont.Dispose();  m_fieldFont = value; txtModifier.Font = (Font)m_fieldFont.Clone(); cmbModifier.Font = (Font)m_fieldFont.Clone(); this.Invalidate(); }
		}
		/// <summary>
		/// Colore del font del field
		/// </summary>
		[Description("Colore del font del field")]
		[Browsable(true)]
		public Color FieldForeColor
		{
			get { return m_fieldBrushColor.Color; }
			// Replaces the brush used for field descriptions and values; the old brush is
			// disposed, so the getter reads the new one.
			set { if (m_fieldBrushColor != null) m_fieldBrushColor.Dispose(); m_fieldBrushColor = new SolidBrush(value); this.Invalidate(); }
		}
		/// <summary>
		/// Font del titolo
		/// </summary>
		[Description("Font del titolo")]
		[Browsable(true)]
		public Font GroupFont
		{
			get { return m_groupFont; }
			// Used for group headers, the help title and the selected field's name in the help
			// header.
			set { if (m_groupFont != null) m_groupFont.Dispose();  m_groupFont = value; this.Invalidate(); }
		}
		/// <summary>
		/// Colore del font del titolo
		/// </summary>
		[Description("Colore del font del titolo")]
		[Browsable(true)]
		public Color GroupForeColor
		{
			get { return m_groupBrushColor.Color; }
			set { if (m_groupBrushColor != null) m_groupBrushColor.Dispose(); m_groupBrushColor = new SolidBrush(value); this.Invalidate(); }
		}
		/// <summary>
		/// Oggetto da modificare
		/// </summary>
		[Description("Oggetto da modificare")]
		[Browsable(true)]
		public object Source
		{
			get {return m_source;}
			// Loading a new object drops the selection and hides the editors, because the old
			// index and rectangles refer to the previous object's fields.
			set
			{
				// 
				// Modifier gestions
				//
				m_selectedField = -1;
				txtModifier.Visible = false;
				cmbModifier.Visible = false;

				m_source = value;
				if (m_source != null)
				{
					if (m_showButtons)
					{
						btnApply.Visible = true;
						btnCancel.Visible = true;
					}
					// riempimento degli array con le caratteristiche dell'oggetto
					// prima si verifica se c'è uno schema dell'oggetto
					// poi si verifica se l'oggetto implementa qualche interfaccia per definire i
					// group e i field

					m_groupDescriptors.Clear();
					m_fieldDescriptors.Clear();

					// Only the first FieldSchemaAttribute is used, and inherited ones count. The
					// source type is expected to carry one, since its ResourceSchema names the
					// resource set.
					object attributeField = null;
					object []   attributes;

					attributes = m_source.GetType().GetCustomAttributes(typeof(FieldSchemaAttribute),true);

					if (attributes.Length >0 )
						attributeField = attributes[0];

					// The resource set is looked up in the entry assembly, so schema resources
					// belong to the application, not to this control's assembly.
					System.Resources.ResourceManager rm = new System.Resources.ResourceManager(((FieldSchemaAttribute)attributeField).ResourceSchema,Assembly.GetEntryAssembly());
					GroupDescriptor groupDescriptor;
					FieldDescriptor fieldDescriptor;

					// Only public fields and properties with a FieldAttribute, or one derived from
					// it, become descriptors; every other member is ignored.
					foreach(MemberInfo memberInfo in m_source.GetType().GetMembers())
					{
						if (memberInfo.MemberType == MemberTypes.Field || memberInfo.MemberType == MemberTypes.Property)
						{
							attributeField = null;
							attributes = memberInfo.GetCustomAttributes(typeof(FieldAttribute),true);

							if (attributes.Length > 0)
							{	// attributo FieldAttribute trovato
								attributeField =attributes[0];
								string resource = ((FieldAttribute)attributeField).Resource;

								string groupDescription;
								try
								{
									// Resource keys are the attribute's name plus a suffix. For
									// "String1" they are String1_GROUP, String1_DESCRIPTION,
									// String1_HELP and, for combos, String1_VALUESARRAY and
									// String1_TEXTARRAY. A missing or failing group name puts the
									// field in an unnamed group.
									groupDescription = rm.GetString(resource+ "_GROUP");
									if (groupDescription == null)
										groupDescription = "";
								}
								catch
								{
									groupDescription = "";
								}

								// Ricerco il group descriptor con il group delle risosrse
								if (! m_groupDescriptors.ContainsKey(groupDescription))
								{
									// se non lo trovo, lo aggiungo nell'array
									groupDescriptor = new GroupDescriptor();
									groupDescriptor.Description = groupDescription;
									m_groupDescriptors.Add(groupDescription,groupDescriptor);
								}
								else
								{
									// se lo trovo lo ricavo dall'array
									groupDescriptor = (GroupDescriptor)m_groupDescriptors[groupDescription];
								}

								// field descriptor non trovato
								fieldDescriptor = new FieldDescriptor();
								fieldDescriptor.Resource = resource;
								try
								{
									// Description, value, member and editor kind are read in one
									// try block. If a step throws, the description is blanked and
									// the later steps are skipped, so Modifier stays unset and
									// DrawField draws no value for that field.
									fieldDescriptor.Description = rm.GetString(resource+ "_DESCRIPTION");		// recupero la descrizione del field
									if (memberInfo is PropertyInfo)
									{
										fieldDescriptor.Value = ((PropertyInfo)memberInfo).GetValue(m_source,null);		// recupero il valore del field
										// OriginalValue starts as the same object as Value. Store
										// and Cancel compare and restore against it, and boxed
										// value types compare by value through Equals.
										fieldDescriptor.OriginalValue = fieldDescriptor.Value;
									}
									else
									{
										fieldDescriptor.Value = ((FieldInfo)memberInfo).GetValue(m_source);		// recupero il valore del field
										fieldDescriptor.OriginalValue = fieldDescriptor.Value;
									}

									fieldDescriptor.MemberInfo			= memberInfo;

									// The attribute's concrete type picks the editor:
									// FieldTextAttribute gives the text box with its hide,
									// read-only, filter and length rules, FieldComboAttribute
									// gives the select box, and FieldButtonAttribute gives a
									// clickable button.
									if (attributeField is FieldTextAttribute)
									{
										// Attributo FIELDTEXT
										fieldDescriptor.Modifier = "TEXTBOX";
										fieldDescriptor.Hide	= ((FieldTextAttribute)attributeField).Hide;
										fieldDescriptor.Readonly= ((FieldTextAttribute)attributeField).Readonly;
										fieldDescriptor.Filter	= ((FieldTextAttribute)attributeField).Filter;
										fieldDescriptor.MaxChars= ((FieldTextAttribute)attributeField).MaxChars;
									}
									else 
										if (attributeField is FieldComboAttribute)
									{
										fieldDescriptor.Modifier = "COMBOBOX";
										// ValuesArray must be an Array that runs parallel to
										// TextArray: entry i of TextArray labels element i of
										// ValuesArray, and both drawing and selection loop over
										// TextArray's length.
										fieldDescriptor.ValuesArray	= rm.GetObject(resource+ "_VALUESARRAY"); // recupero il valore degli elementi della combobox
										fieldDescriptor.TextArray	=(string[])rm.GetObject(resource+ "_TEXTARRAY"); // recupero la descrizione degli elementi della combobox
										if (FillCombo != null)
											FillCombo(this,new FillComboEventArgs(fieldDescriptor,resource,m_source));
									}
									else
										if (attributeField is FieldButtonAttribute)
									{
										fieldDescriptor.Modifier = "BUTTON";
									}

								}
								catch
								{	// risorsa a deafult
									fieldDescriptor.Description = "";
								}
								try
								{
									// Help is read in its own try, so a missing help string leaves
									// the description and value already read.
									fieldDescriptor.Help = rm.GetString(resource+ "_HELP");		// recupero lo help del field
								}
								catch
								{	// risorsa a deafult
									fieldDescriptor.Help = "";
								}

								// aggiungo il field appena modificato
								groupDescriptor.FieldDescriptors.Add(fieldDescriptor);
							}
						}
					}

					// Riempimento dell'array di field descriptors
  					foreach(GroupDescriptor groupdescriptor in m_groupDescriptors.Values)
					{
						// Flattens in group order, then in each group's insertion order, which is
						// the order OnPaint draws in. Index i here is therefore the i-th drawn
						// field for navigation and hit-testing.
						foreach(FieldDescriptor fielddescriptor in	groupdescriptor.FieldDescriptors)
						{
							m_fieldDescriptors.Add(fielddescriptor);
						}
					}
				}
				else
				{
					// With no object the buttons are hidden and OnPaint gives the whole width to
					// the help area.
					btnApply.Visible  = false;
					btnCancel.Visible = false;
				}


				// Redraw dell'oggetto
				this.Invalidate();

			}
		}
		#endregion
		#region Override
		/// <summary>
		/// GroupDescriptor Class
		/// </summary>
		class GroupDescriptor
		{
			public string	Description;
			/// <summary>
			/// Fields of this group in member order; they are drawn under the group header.
			/// </summary>
			public	ArrayList FieldDescriptors = new ArrayList();
		} //	GroupDescriptor

		/// <summary>
		/// FieldDescriptor Class
		/// </summary>
		public class FieldDescriptor
		{
			/// <summary>
			/// Resource is both the key prefix for resources and the name used by GetFieldData,
			/// SetFieldData and EventButtonClickArgs.ID.
			/// </summary>
			public string	Resource;
			public string	Modifier;
			public string	Description;
			public object	Value;				// Tipo del campo (Float,Int,etc.)
			/// <summary>
			/// The value at load or at the last Apply. Cancel restores it, and Store compares
			/// against it to enable the buttons.
			/// </summary>
			public object	OriginalValue;
			public object	ValuesArray;
			public string[]	TextArray;
			/// <summary>
			/// Both rectangles are written by DrawField on every paint. Before the first paint they
			/// are empty, so clicks hit nothing and SelectField would size the editor to nothing.
			/// </summary>
			public Rectangle ValueRectangle;
			public Rectangle DescriptionRectangle;
			public MemberInfo		MemberInfo;
			/// <summary>
			/// Filter and MaxChars also drive display: hex and binary values are zero-padded to
			/// MaxChars digits.
			/// </summary>
			public ExTextBox.Filters	Filter;
			public int		MaxChars;
			public bool		Hide;
			public bool		Readonly;
			public string	Help;
		} //	FieldDescriptor
		/// <summary>
		/// Example Object
		/// </summary>
		[FieldSchema("RalroVio.Controls.example")]
		class ExampleObject 
		{
			/// <summary>
			/// Sample of the attribute use: the schema attribute names the resource base, and each
			/// member names its key prefix. Combo values are compared with Equals, so Choice1 = 2
			/// shows only if ValuesArray holds a boxed int 2; a long 2 would not match and the
			/// field would show "Unknown".
			/// </summary>
			[FieldText("String1")]	public string	String1;
			[FieldText("String2")]	public string	String2;
			[FieldText("String3")]  public string	String3;
			[FieldText("String4")]  public string	String4;
			[FieldCombo("Choice1")] public int		Choice1;
			[FieldCombo("Choice2")]	public int		Choice2;
			[FieldCombo("Choice3")] public int		Choice3;

			public ExampleObject()
			{
				String1 = "prova";
				String2 = "pippo";
				String3 = "pluto";
				String4 = "peppe";
				Choice1 = 2;
				Choice2 = 1;
				Choice3 = 3;
			}
		} // ExampleObject
		#endregion
		#region Constructor & Finalizer
		/// <summary>
		/// Releases the fonts, brushes and help image this control owns, including any passed in
		/// through the font and color properties.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				base.Dispose( disposing );
				if (m_groupFont != null)
					m_groupFont.Dispose();
				if (m_groupBrushColor != null)
					m_groupBrushColor.Dispose();
				if (m_fieldFont != null)
					m_fieldFont.Dispose();
				if (m_fieldBrushColor != null)
					m_fieldBrushColor.Dispose();

				m_helpImage.Dispose();
			}
			base.Dispose( disposing );		
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Linear search by Resource; returns the pending Value, which may not be written to Source
		/// yet. Returns null when no field matches, and also when the match's Value is null.
		/// </summary>
		public	object GetFieldData(string name)
		{
			// Viene ricercata il field nell'array delle fieldcaptions
			// sulla base del suo nome
			foreach(FieldDescriptor	field in m_fieldDescriptors)
				if (field.Resource == name)
			{	// l'ho trovato mi salvo il valore
				return field.Value;
			}
			return null;
		}

		/// <summary>
		/// Sets the pending Value of the first field whose Resource matches and repaints. The
		/// object itself changes only on Apply, the buttons are not enabled here, and an unknown
		/// name is ignored.
		/// </summary>
		public	void SetFieldData(string name, object value)
		{
			// Viene ricercata il field nell'array delle fieldcaptions
			// sulla base del suo nome
			foreach(FieldDescriptor	field in m_fieldDescriptors)
				if (field.Resource == name)
			{	// l'ho trovato mi salvo il valore
				try
				{
					field.Value = value;		// recupero il valore del field
					this.Invalidate();
					return;
				}
				catch
				{
				}
			}
		}
		#endregion

		#region private methods
		/// <summary>
		/// Same as pressing Apply: writes all pending values to Source, clears the selection and
		/// raises ObjectChanged.
		/// </summary>
		public void AcceptChanges()
		{
            btnApply_Click(null, null);
		}


		/// <summary>
		/// Runs on editor Leave, on every text change, and before keyboard or mouse navigation. It
		/// copies the editor's content into the selected descriptor: the text box's Value, or the
		/// ValuesArray element at the combo's SelectedIndex, which is left unchanged if nothing is
		/// selected.
		/// </summary>
		private void Store()
		{
			this.SuspendLayout();
			// selectedfield diverso da -1 viene dalla procedura change or selectField
			// l'azione con Store va fatta se il field è spento
			if (m_selectedField >= 0)
			{
				// Caso modifier TEXTBOX
				if (((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Modifier == "TEXTBOX")
				{
					if (m_selectedField >= 0)
						((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Value = txtModifier.Value;
				}
				else 
					if (((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Modifier == "COMBOBOX")
				{
					if (m_selectedField >= 0)
						if (cmbModifier.SelectedIndex >= 0)
							((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Value = ((Array)((FieldDescriptor)m_fieldDescriptors[m_selectedField]).ValuesArray).GetValue(cmbModifier.SelectedIndex);
				}
				FieldDescriptor field = (FieldDescriptor)m_fieldDescriptors[m_selectedField];
				// StoreChange is raised on each Store while the value differs from OriginalValue,
				// so typing "abc" over "prova" raises it once per keystroke.
				if (! field.Value.Equals(field.OriginalValue) && StoreChange != null)
					StoreChange(this,new StoreChangeEventArgs(field,field.Resource,Source));

				// The scan runs only while the buttons are disabled, so once any field differs
				// they stay enabled until Apply or Cancel, even if the value is typed back.
				if (! btnApply.Enabled)
				{
					btnCancel.Enabled = false;
					btnApply.Enabled = false;
					foreach(FieldDescriptor field2 in m_fieldDescriptors)
					{
						if (!Object.Equals(field2.Value, field2.OriginalValue))
						{
							btnCancel.Enabled = true;
							btnApply.Enabled = true;
							break;
						}
					}
				}
			}
			this.ResumeLayout();
		}
		//-------------------------------------------------------------------------
		private void DrawField(FieldDescriptor fieldDescriptor,Rectangle fieldRectangle,Graphics gc)
		{
			// Impostazione stringformat
			Rectangle r = new Rectangle(fieldRectangle.X,fieldRectangle.Y,fieldRectangle.Width >> 1,fieldRectangle.Height);
			Rectangle vr = new Rectangle(r.Right + 4,fieldRectangle.Y,(fieldRectangle.Width >> 1) -5,fieldRectangle.Height);
			StringFormat format = new StringFormat();

			format.LineAlignment = StringAlignment.Center;
			format.Alignment = StringAlignment.Near;
			gc.TextContrast =12;
			format.Trimming = StringTrimming.EllipsisCharacter;
			format.FormatFlags = StringFormatFlags.NoWrap;

			// Render description

			if (m_selectedField >= 0 && m_fieldDescriptors[m_selectedField].Equals(fieldDescriptor))
			{
				using (LinearGradientBrush brush = new LinearGradientBrush(r,TitleStartColor,TitleEndColor,LinearGradientMode.Horizontal))
				{
					gc.FillRectangle(brush,r);
					gc.DrawString(fieldDescriptor.Description,m_fieldFont,SystemBrushes.HighlightText,r,format);
				}
			}
			else
				gc.DrawString(fieldDescriptor.Description,m_fieldFont,m_fieldBrushColor,r,format);

			// Rendering Value
			if (fieldDescriptor.Modifier == "TEXTBOX")
			{
				// Floats use invariant culture, so 1.5 shows as "1.5". Hex and binary values are
				// padded to MaxChars, e.g. 10 with MaxChars 4 shows "000a" or "1010". Hidden
				// fields show one '#' for each character.
				if (fieldDescriptor.Value is float)
					gc.DrawString(Convert.ToString((float)fieldDescriptor.Value,NumberFormatInfo.InvariantInfo),m_fieldFont,m_fieldBrushColor,vr,format);
				else
					if (fieldDescriptor.Filter == ExTextBox.Filters.HEX_NUMBER)
					gc.DrawString(Convert.ToString(Convert.ToInt32(fieldDescriptor.Value),16).PadLeft(fieldDescriptor.MaxChars,'0'),m_fieldFont,m_fieldBrushColor,vr,format);
				else if(fieldDescriptor.Filter == ExTextBox.Filters.BINARY_NUMBER)
					gc.DrawString(Convert.ToString(Convert.ToInt32(fieldDescriptor.Value),2).PadLeft(fieldDescriptor.MaxChars,'0'),m_fieldFont,m_fieldBrushColor,vr,format);
				else if (!fieldDescriptor.Hide)
					gc.DrawString(fieldDescriptor.Value.ToString(),m_fieldFont,m_fieldBrushColor,vr,format);
				else
				{
					string s ="";
					gc.DrawString(s.PadLeft(fieldDescriptor.Value.ToString().Length,'#'),m_fieldFont,m_fieldBrushColor,vr,format);
				}

			}
			else if (fieldDescriptor.Modifier == "COMBOBOX")
			{
				// Shows the label of the first ValuesArray element that equals Value, or "Unknown"
				// if there is none.
				string valueDescription = "Unknown";
				for(int c = 0; c < fieldDescriptor.TextArray.Length; c++)
				{
					if (fieldDescriptor.Value.Equals(((Array)fieldDescriptor.ValuesArray).GetValue(c)))
					{
						valueDescription = fieldDescriptor.TextArray[c];
						break;
					}
				}
				gc.DrawString(valueDescription,m_fieldFont,m_fieldBrushColor,vr,format);
			}
			else if (fieldDescriptor.Modifier == "BUTTON")
			{
				// Button fields draw a 36 px rounded box with "..." at the left of the value area;
				// clicking it raises ButtonClick through SelectField.
				Rectangle v = new Rectangle(vr.Left+2,vr.Top,36,vr.Height);
				DrawUtility.DrawRoundedButton(gc,v,3,TitleStartColor,TitleEndColor,Color.Black);
				format.Alignment = StringAlignment.Center;
				gc.DrawString("...",m_fieldFont,m_fieldBrushColor,v,format);
				format.Alignment = StringAlignment.Near;
			}

			// Kept for hit-testing in OnMouseDown and for placing the editor in SelectField.
			fieldDescriptor.ValueRectangle = vr;
			fieldDescriptor.DescriptionRectangle = r;

			format.Dispose();
		}
		//-------------------------------------------------------------------------
		public void SelectField(int index)
		{
			if (index >= 0 && index < m_fieldDescriptors.Count)
			{
				m_selectedField = index;
				SelectField((FieldDescriptor)m_fieldDescriptors[index]);
			}
		}
		//-------------------------------------------------------------------------
		private	void SelectField(FieldDescriptor fd)
		{
			if (fd.Modifier == "TEXTBOX")
			{
				txtModifier.Size = new Size(fd.ValueRectangle.Width -3,fd.ValueRectangle.Height+4);
				txtModifier.Filter = fd.Filter;
				// Keeps TextChanged from calling Store while the field's current value is loaded
				// into the text box.
				m_avoidStore = true;		// se avviene un cambio di fuoco tra le controlliamo non usciamo dal field
				// perchè abbiamo ancora un ingrediente da inserire

				if(fd.Value is float)
					txtModifier.Text = Convert.ToString((float)fd.Value,NumberFormatInfo.InvariantInfo);
				else
					if (fd.Filter ==  ExTextBox.Filters.HEX_NUMBER)
					txtModifier.Value = fd.Value;
				else
					if (fd.Filter ==  ExTextBox.Filters.BINARY_NUMBER)
					txtModifier.Value = fd.Value;
				else
					txtModifier.Text = fd.Value.ToString();
				m_avoidStore = false;
				txtModifier.Location = new Point(fd.ValueRectangle.X + 2,fd.ValueRectangle.Y +1);
				// The caret goes to the end of the loaded text; MaxLength and PasswordChar follow
				// the field's MaxChars and Hide settings.
				txtModifier.SelectionStart = txtModifier.Text.Length;
				txtModifier.MaxLength = fd.MaxChars;
				txtModifier.Visible = true;
				cmbModifier.Visible = false;
				if (fd.Hide)
					txtModifier.PasswordChar = '#';
				else
					txtModifier.PasswordChar = '\0';
				txtModifier.ReadOnly = fd.Readonly;
				txtModifier.Focus();

			}
			else
				if (fd.Modifier ==  "COMBOBOX")
			{
				// The list is refilled for each combo field with the flag set, so Leave events
				// raised while it is hidden and cleared do not Store.
				cmbModifierFilling = true;
				cmbModifier.Visible = false;
				cmbModifier.SuspendLayout();
				cmbModifier.Clear();
				cmbModifier.Size = new Size(fd.ValueRectangle.Width -3,fd.ValueRectangle.Height+4);
				cmbModifier.Location = new Point(fd.ValueRectangle.X,fd.ValueRectangle.Y - 1);

				for(int tag = 0; tag < fd.TextArray.Length; tag++)
				{
					cmbModifier.AddItem(((Array)fd.ValuesArray).GetValue(tag),fd.TextArray[tag]);
				}
				// The loop does not stop at a match, so if ValuesArray holds a value twice, the
				// last matching index is selected.
				for(int tag = 0; tag < fd.TextArray.Length; tag++)
				{
					if (fd.Value.Equals(((Array)fd.ValuesArray).GetValue(tag)))
						cmbModifier.SelectedIndex = tag;
				}

				txtModifier.Visible = false;
				cmbModifier.Visible = true;
				cmbModifier.Focus();
				cmbModifier.ResumeLayout(false);
				cmbModifierFilling = false;
			}
			else
				if (fd.Modifier ==  "BUTTON")
			{
				// Button fields open no editor; they raise ButtonClick with the field's Resource
				// as ID.
				if (ButtonClick != null)
					ButtonClick(this,new EventButtonClickArgs(fd.Resource,m_source));
			}

			// Repaints the help area with the new field's help and the description row with its
			// highlight.
			this.Invalidate(m_helpRectangle);
			this.Invalidate(fd.DescriptionRectangle);
		}
		//-------------------------------------------------------------------------
		protected void Modifier_KeyDown(object sender, KeyEventArgs e)
		{
			int selectedField = m_selectedField;
			if (e.KeyCode == Keys.Tab)
			{
				// Memorizza il vecchio field e passa con il tab a quello successivo
				Store();
				e.Handled = true;
				
				m_selectedField = -1;
				if (selectedField >= 0)
					this.Invalidate(((FieldDescriptor)m_fieldDescriptors[selectedField]).DescriptionRectangle);
				m_selectedField = selectedField;
				// After the last field, Tab moves to Apply or Cancel if one is enabled. Otherwise
				// it wraps, e.g. at index 6 of 7 fields with no changes it selects index 0.
				if (m_selectedField < m_fieldDescriptors.Count -1)
					m_selectedField++;
				else
				{
					// Passa al pulsante applica
					m_selectedField = -1;
					if (btnApply.Enabled)
						btnApply.Focus();
					else
						if (btnCancel.Enabled)
						btnCancel.Focus();
					else
						m_selectedField = 0;
				}

				if (!btnApply.Focused && !btnCancel.Focused)
					SelectField((FieldDescriptor)m_fieldDescriptors[m_selectedField]);

			}
			if (e.KeyCode == Keys.Down)
			{
				// Memorizza il vecchio field e passa con il cursore in basso a quello successivo
				Store();
				e.Handled = true;
				
				m_selectedField = -1;
				if (selectedField >= 0)
					this.Invalidate(((FieldDescriptor)m_fieldDescriptors[selectedField]).DescriptionRectangle);
				m_selectedField = selectedField;
				if (m_selectedField < m_fieldDescriptors.Count -1)
					m_selectedField++;
				else
					m_selectedField = 0;
				SelectField((FieldDescriptor)m_fieldDescriptors[m_selectedField]);
			}
			if (e.KeyCode == Keys.Up)
			{
				// Memorizza il vecchio field e passa con il cursore in alto a quello precedente
				Store();
				e.Handled = true;
				
				m_selectedField = -1;
				if (selectedField >= 0)
					this.Invalidate(((FieldDescriptor)m_fieldDescriptors[selectedField]).DescriptionRectangle);
				m_selectedField = selectedField;
				if (m_selectedField > 0)
					m_selectedField--;
				else
					m_selectedField = m_fieldDescriptors.Count-1;
				SelectField((FieldDescriptor)m_fieldDescriptors[m_selectedField]);
			}
			if (e.KeyCode == Keys.Escape)
				btnCancel.PerformClick();
			if (e.KeyCode == Keys.Return)
			{
				// Esegue la funzione del pulsante applica
				Store();
				e.Handled = true;
				m_selectedField = -1;
				btnApply.PerformClick();
			}
		}
		/// <summary>
		/// Tab on Apply goes to Cancel if enabled, otherwise back to the first field.
		/// </summary>
		private void btnApply_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Tab)
			{
				if (btnCancel.Enabled)
					btnCancel.Focus();
				else
				{
					m_selectedField = 0;
					SelectField((FieldDescriptor)m_fieldDescriptors[m_selectedField]);
				}
				e.Handled = true;
			}
		}

		private void btnCancel_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Tab)
			{
				// Tab on Cancel always returns to the first field.
				m_selectedField = 0;
				SelectField((FieldDescriptor)m_fieldDescriptors[m_selectedField]);
				e.Handled = true;
			}
		}
		/// <summary>
		/// Left clicks are hit-tested against the rectangles recorded by the last paint, in list
		/// order. The current field is stored before the clicked one is selected, and clicks
		/// outside every field change nothing.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (m_source == null) return;
			// Selected Field Management
			if (e.Button == MouseButtons.Left)
			{
				int i = 0;
				int selectedField;

				foreach(FieldDescriptor fieldDescriptor in m_fieldDescriptors)
				{
					if (fieldDescriptor.ValueRectangle.Contains(e.X,e.Y) || fieldDescriptor.DescriptionRectangle.Contains(e.X,e.Y))
					{
						// Memorizza il vecchio field e ne cerca uno nuovo
						Store();
						selectedField = m_selectedField;
						m_selectedField = -1;
						if (selectedField >= 0)
							this.Invalidate(((FieldDescriptor)m_fieldDescriptors[selectedField]).DescriptionRectangle);
						m_selectedField = selectedField;
						m_selectedField = i;
						SelectField(fieldDescriptor);
						return;
					}
					i++;
				}
			}
		} // OnMouseDown

		/// <summary>
		/// Writes every pending Value to the source through reflection, then reads it back, so
		/// Value shows what the member actually holds after its setter runs.
		/// </summary>
		private void btnApply_Click(object sender, System.EventArgs e)
		{
			foreach(FieldDescriptor field in m_fieldDescriptors)
			{
				field.OriginalValue = field.Value;

				if (field.MemberInfo is FieldInfo)
				{
					((FieldInfo)field.MemberInfo).SetValue(m_source,field.Value);
					field.Value		= ((FieldInfo)field.MemberInfo).GetValue(m_source);
				}
				else
				{
					// Byte properties receive Convert.ToByte of the value, so an int 200 is stored
					// as byte 200; values outside 0 to 255 make Convert.ToByte throw.
					if (((PropertyInfo)field.MemberInfo).PropertyType.ToString()=="System.Byte")
						((PropertyInfo)field.MemberInfo).SetValue(m_source,Convert.ToByte(field.Value),null);
					else
						((PropertyInfo)field.MemberInfo).SetValue(m_source,field.Value,null);
					field.Value		= ((PropertyInfo)field.MemberInfo).GetValue(m_source,null);
				}

			}
			// Set while the editors are hidden so that Leave or TextChanged raised by hiding them
			// does not call Store.
			m_avoidStore = true;
			btnCancel.Enabled = false;
			btnApply.Enabled = false;
			txtModifier.Visible = false;
			cmbModifier.Visible = false;
			m_avoidStore = false;
			m_selectedField = -1;
			this.Invalidate();

			// Raised only after all members have been written, with the edited object as argument.
			if (ObjectChanged != null)
				ObjectChanged(this,new EventObjectChangedArgs(m_source));

		}
		/// <summary>
		/// The field rectangles change with the size, so the selection is dropped and the editors
		/// are hidden rather than left at stale positions.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			m_selectedField = -1;
			base.OnResize(e);
			txtModifier.Visible = false;
			cmbModifier.Visible = false;
		}

		/// <summary>
		/// Restores OriginalValue on every descriptor. The source object is not touched, because
		/// nothing has been written to it since load or the last Apply.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			foreach(FieldDescriptor field in m_fieldDescriptors)
			{
				field.Value		= field.OriginalValue;
			}
			m_avoidStore = true;
			btnCancel.Enabled = false;
			btnApply.Enabled = false;
			txtModifier.Visible = false;
			cmbModifier.Visible = false;
			m_selectedField = -1;
			this.Invalidate();
			m_avoidStore = false;
		}
		#endregion

		#region Drawing functions
		/// <summary>
		/// OnPaint Event
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle cr = this.ClientRectangle;	// client rectangle with scroll region
			Rectangle	groupRectangle;
			Rectangle	groupRectangle2;
			Rectangle	fieldRectangle;
			Rectangle	helpRectangle;
			IEnumerator group;
			GroupDescriptor groupDescriptor;

			int groupIndex = 0;
			int fieldIndex = 0;
			float x;
			int groupHeight;
			int fieldHeight;
			int fieldStartY;
			LinearGradientBrush lb;
			StringFormat gFormat = new StringFormat();
			gFormat.LineAlignment = StringAlignment.Center;
			gFormat.Alignment = StringAlignment.Near;
			gFormat.Trimming = StringTrimming.EllipsisCharacter;
			StringFormat hFormat = new StringFormat();
			hFormat.LineAlignment = StringAlignment.Near;
			hFormat.Alignment = StringAlignment.Near;
			hFormat.Trimming = StringTrimming.EllipsisCharacter;
			

            Graphics graph = e.Graphics;
			group = m_groupDescriptors.Values.GetEnumerator();

			// Row heights come from the measured height of "0". For a field font of 13.8 px,
			// fieldHeight is 16 and rows step 18 px, since each row adds 2.
			x = graph.MeasureString("0",m_groupFont).Height;
			// Calcolo dell'altezza delle righe di descrizione dei group e dei field
			groupHeight  = (int)(x + 5);
			x = graph.MeasureString("0",m_fieldFont).Height;
			fieldHeight  = (int)x + 3;

			// Calcolo del rettangolo dell'help
			if (m_source != null)
				helpRectangle = new Rectangle(cr.Width/5*3 + 3,m_titleRectangle.Bottom + 8,cr.Right- (cr.Width/5*3) - 6,cr.Bottom- m_titleRectangle.Bottom - 9);
                else
                helpRectangle = new Rectangle(cr.Left + 8,m_titleRectangle.Bottom + 8,cr.Width-16,cr.Bottom- m_titleRectangle.Bottom - 9);
            m_helpRectangle = helpRectangle;
			
			// Calcolo della posizione inziale
			fieldStartY = m_titleRectangle.Bottom + 5;

			// Render help
			if (m_help)
				using (Pen pen = new Pen(m_titleEndColor))
				{
					// The image scales to the help width less 30 px, capped at 1.2 times its size;
					// a 64 px image in a 106 px area gets 76/64, about 1.19.
					x = helpRectangle.Width -30 ;				// Simply after deleting the shading
					x = x / m_helpImage.Width;
					x = Math.Min(x,1.2f);
					int imageWidth = (int)(m_helpImage.Width * x);
					int imageHeight = (int)(m_helpImage.Height * x);

				    Rectangle helpImageDirtyRect= new Rectangle(helpRectangle.Right - imageWidth - 5,helpRectangle.Bottom - imageHeight -5,imageWidth,imageHeight);
					graph.DrawImage(m_helpImage,helpImageDirtyRect);
					if (m_source != null) graph.DrawLine(pen,new Point(helpRectangle.Left,helpRectangle.Top + 1),new Point(helpRectangle.Left,helpRectangle.Bottom -1));

					Rectangle helpHeaderRectangle = new Rectangle(helpRectangle.Left,helpRectangle.Top,helpRectangle.Width,(int)(graph.MeasureString("0",m_groupFont).Height));
					// The help text box fills the space between the header line and the image.
					Rectangle helpTextRectangle = new Rectangle(helpRectangle.Left + 2,helpHeaderRectangle.Bottom + 3,helpRectangle.Width -4,helpRectangle.Height - helpHeaderRectangle.Bottom - 1 - helpImageDirtyRect.Height);
					Rectangle helpHeaderLineRectangle = new Rectangle(helpHeaderRectangle.Left + 2,helpHeaderRectangle.Bottom,helpHeaderRectangle.Width -2,1);


					// Configuring RichText control
					txtHelp.Location = new Point(helpHeaderLineRectangle.Left,helpHeaderLineRectangle.Top + 3);
					txtHelp.Size = new Size(helpTextRectangle.Width,helpTextRectangle.Height);
					// Rendering help values

					if (m_selectedField >= 0)
					{
					
						graph.DrawString(((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Description,m_groupFont,m_groupBrushColor,helpHeaderRectangle,hFormat);

						string	strhelp = ((FieldDescriptor)m_fieldDescriptors[m_selectedField]).Help;
						// Modify string to have a RTF format
						try
						{
							// Help is wrapped as RTF in the same way as HelpString. If the
							// RichTextBox rejects it, the raw string is shown as plain text.
							if (strhelp != null && strhelp.Length >= 11 && strhelp.Substring(0,11) == @"{\rtf1\ansi")
								txtHelp.Rtf = strhelp;
							else
								if (strhelp ==null)
								txtHelp.Rtf = @"{\rtf1\ansi \b0}";
							else
								txtHelp.Rtf = @"{\rtf1\ansi \b0" + strhelp + "}";
						}
						catch
						{
							txtHelp.Text = strhelp;
						}
					}
					// With no object or no selection, the general HelpTitle and HelpString are
					// shown instead of field help.
					if (m_source == null || m_selectedField == -1)
					{
						// Rendering help title
						graph.DrawString(m_helpTitle,m_groupFont,m_groupBrushColor,helpHeaderRectangle,hFormat);

						// Rendering help values
						txtHelp.Rtf = m_helpString;
					}
					// Rendering line help
					using (LinearGradientBrush lbb = new LinearGradientBrush(helpHeaderLineRectangle,m_themeColor,Color.White,0,true))
						graph.FillRectangle(lbb,helpHeaderLineRectangle);
				}


			// C'è un oggetto da editare
			if (m_source != null)
			while(group.MoveNext())
								{
				// For each groupdescriptor
				groupDescriptor = (GroupDescriptor)group.Current;

				// Rendering group description
				groupRectangle = new Rectangle(3,fieldStartY,cr.Width - helpRectangle.Width,groupHeight);

				// Rendering group separator
				groupRectangle2 = new Rectangle(groupRectangle.Left,groupRectangle.Bottom - 3,(int)(groupRectangle.Width/1.2),1);
				lb = new LinearGradientBrush(groupRectangle2,m_themeColor,Color.White,0,true);

				graph.DrawString(groupDescriptor.Description,m_groupFont,m_groupBrushColor,groupRectangle.Left,groupRectangle.Top);
				graph.FillRectangle(lb,groupRectangle2);
				fieldStartY = groupRectangle.Bottom;
				
				// For each field
				foreach(FieldDescriptor fieldDescriptor in groupDescriptor.FieldDescriptors)
				{
					// Field rows are three-fifths of the client width. DrawField records their
					// rectangles, and each group ends with a 10 px gap before the next header.
					fieldRectangle = new Rectangle(3,fieldStartY,(cr.Width/5)*3,fieldHeight);
					
					//	rendering
					DrawField(fieldDescriptor,fieldRectangle,graph);
					
					// prepares next location
					fieldStartY+= fieldHeight +2;

					fieldIndex ++;
				}
				groupIndex ++;
				fieldIndex = 0;
				// Calcolo posizione della riga successiva
				fieldStartY+= 10;
				
				// Chiudo le risorse allocate
				lb.Dispose();
			}
			hFormat.Dispose();
			gFormat.Dispose();

		}

		private void Modifier_Leave(object sender, System.EventArgs e)
		{
			// Leaving an editor stores its value unless storing is suppressed; for the combo it is
			// also skipped while the list is being refilled.
			if (! m_avoidStore)
				if (sender == cmbModifier)
			{
				if (!cmbModifierFilling)
					Store();			// in modo tale che non venga chiamato quando altrimenti esaurisco la lista
			}
			else
				Store();
		}

		private void txtHelp_Enter(object sender, System.EventArgs e)
		{
			// The help box is read-only, so focus entering it moves on to the next control on the
			// form.
			this.ParentForm.SelectNextControl(this,true,false,true,true);
		}

		private void txtModifier_TextChanged(object sender, System.EventArgs e)
		{
			// Stores each edit as it is typed, except while the code itself loads the text box.
			if (! m_avoidStore)
				Store();
		}

		private void FieldEditor_Resize(object sender, System.EventArgs e)
		{
			// Repaints the bottom-anchored buttons after the control is resized.
			btnApply.Invalidate();
			btnCancel.Invalidate();
		}
		#endregion

		#region FillCombo event

		/// <summary>
		/// Passed to FillCombo with the field's descriptor, its resource name and the source object
		/// being loaded.
		/// </summary>
		public class FillComboEventArgs:System.EventArgs
		{
			private FieldEditor.FieldDescriptor m_fielddescriptor;
			private string		m_name;
			private object		m_source;


			public FieldEditor.FieldDescriptor		FieldDescriptor
			{
				get { return m_fielddescriptor;}
			}

			public string Name
			{
				get	{return m_name;}
			}

			public object Source
			{
				get {return m_source;}
			}

			public FillComboEventArgs(FieldEditor.FieldDescriptor fielddescriptor, string name,object source)
			{
				m_fielddescriptor = fielddescriptor;
				m_name = name;
				m_source = source;
			}
		}
		#endregion
		#region StoreChange event

		/// <summary>
		/// Passed to StoreChange with the changed descriptor, its Resource and the current Source.
		/// </summary>
		public class StoreChangeEventArgs:System.EventArgs
		{
			private FieldEditor.FieldDescriptor m_fielddescriptor;
			private string		m_name;
			private object		m_source;


			public FieldEditor.FieldDescriptor		FieldDescriptor
			{
				get { return m_fielddescriptor;}
			}

			public string Name
			{
				get	{return m_name;}
			}

			public object Source
			{
				get {return m_source;}
			}

			public StoreChangeEventArgs(FieldEditor.FieldDescriptor fielddescriptor, string name,object source)
			{
				m_fielddescriptor = fielddescriptor;
				m_name = name;
				m_source = source;
			}
		}
		#endregion
		#region ButtonClick event

		public class EventButtonClickArgs:System.EventArgs
		{
			private string m_ID;
			private object m_source;
			/// <summary>
			/// Identifica il tasto premuto
			/// </summary>
			public string ID { get { return m_ID; } }
			public object Source { get { return m_source; } }

			public EventButtonClickArgs(string ID,object source)
			{
				m_ID = ID;
				m_source = source;
			} // EventButtonClickArgs
		} // EventButtonClickArgs
		#endregion
		#region ObjectChanged event

		/// <summary>
		/// Passed to ObjectChanged after Apply, carrying the source object the values were written
		/// to.
		/// </summary>
		public class EventObjectChangedArgs:System.EventArgs
		{
			private object m_objectChanged;

			public object ObjectChanged { get { return m_objectChanged; } }

			public EventObjectChangedArgs(object objectChanged)
			{
				m_objectChanged = objectChanged;
			} // EventObjectChangedArgs
		} // EventObjectChangedArgs
		#endregion
	}
}
