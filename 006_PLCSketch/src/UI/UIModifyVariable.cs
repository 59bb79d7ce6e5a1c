/*
 * Edits a MemoryVariable in place through a modal dialog, and also sets up a new one. The
 * constructor fills the type list according to the current PLC kind and whether the variable is
 * shared. It adds two entries per project structure with encoded keys, fills the memory and access
 * lists, and preselects everything from the variable. Changing the type runs
 * cmbTypes_SelectIndexChanged, which refreshes the value field through the memory handler, sets
 * the length and writes default limits into the variable. OK validates the input and copies the
 * fields back. Cancel restores the type and limits captured at construction, because the type
 * handler and the EU button change them early.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    /// <summary>
    /// Form for creating and modifying variables
    /// </summary>
    public class UIModifyVariable : System.Windows.Forms.Form
    {
        internal RalroVio.Controls.ExTextBox txtRemark;
        private System.Windows.Forms.Label lblRemark;
        private System.Windows.Forms.Label lblName;
        internal RalroVio.Controls.ExTextBox txtName;
        private System.Windows.Forms.Label lblType;
        private RalroVio.Controls.SelectBox cmbTypes;
        private System.Windows.Forms.Label lblAccess;
        private RalroVio.Controls.SelectBox cmbAccess;
        internal RalroVio.Controls.ExTextBox txtValue;
        private System.Windows.Forms.Label lblMemory;
        private RalroVio.Controls.SelectBox cmbMemory;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
        protected RalroVio.Controls.exButton btnCancel;
        private System.Windows.Forms.Label lblValue;
        internal RalroVio.Controls.ExTextBox txtLen;
        private System.Windows.Forms.Label lblLen;
        protected RalroVio.Controls.exButton btnEU;
        public System.Windows.Forms.HelpProvider help;
        private System.ComponentModel.Container components;
        
        //Modifiers
        private MemoryVariable m_variable;

        /// <summary>
        /// Type and limits as they were on entry, restored by btnCancel_Click and used by the type
        /// handler to tell a real type change from a return to the original type.
        /// </summary>
        private RalroVio.Controls.Pin.Types m_originaltype;
        private double m_originalminvalue;
        private double m_originalmaxvalue;
        /// <summary>
        /// Source of the structure list, the PLC list for shared variables and structure lengths.
        /// </summary>
        private Project m_project;
        /// <summary>
        /// Variables searched by btnOK_Click for a case-insensitive name clash; m_variable itself
        /// is skipped by reference.
        /// </summary>
        private ArrayList m_variables;

        /// <summary>
        /// Creates new instance
        /// </summary>
        /// <param name="variable">Variable to modify</param>
        /// <param name="variables">List of variables for checking name</param>
        public UIModifyVariable(MemoryVariable variable,ArrayList variables,Project project)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            #region FORM CREATION

            // May be null; every PLC test below treats null as a PLC that is not StandAlone and,
            // for the 24-bit types, as excluded.
            PLC plc = App.MainForm.CurrentPLC;
            // Length is hidden until an array type is selected.
            lblLen.Visible=false;
            txtLen.Visible=false;
            //Initialize local variables
            m_variable = variable;
            m_originaltype = m_variable.Type;
            m_originalminvalue = m_variable.MinValue;
            m_originalmaxvalue = m_variable.MaxValue;
            m_variables = variables;
            m_project = project;
            txtName.Filter = RalroVio.Controls.ExTextBox.Filters.VariableName;
            txtLen.Filter=ExTextBox.Filters.UnsignedWord;
            // These five scalar types are offered for every PLC kind and for shared variables.
            cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Bit,RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Bit]);
            cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Single,RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Single]);
			cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Float,RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Float]);	
            cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Integer16, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Integer16]);
            cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.UnsignedInteger16, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.UnsignedInteger16]); 
            //I tipi 24 bit non sono supportati nell'Epsilon
            if (plc != null && !(plc is DDCWce))
            {
                // 24-bit types need a known PLC that is not a DDCWce.
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Signed24, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Signed24]);
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Unsigned24, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Unsigned24]);
            }
            //StandAlone
            if ((plc is StandAlonePLC))
            {
                // A StandAlone PLC gets only these four array forms and none of the 48-bit, 8-bit,
                // string or time types below.
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.SingleArray, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.SingleArray));
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.FloatArray, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.FloatArray));
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.SignedInteger16Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.SignedInteger16Array));
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.UnsignedInteger16Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.UnsignedInteger16Array));
            }
            //Epsilon o MONOEE
            if(plc == null || !(plc is StandAlonePLC))
            {
                // Reached with no PLC or with a PLC that is not StandAlone; String and Time are
                // further withheld from shared variables.
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Signed48, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Signed48]);
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Unsigned48, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Unsigned48]);
                cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Integer8, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Integer8]);

                //Aggiunge il tipo Stringa
                //Tolto per variabili condivise
                if (!(m_variable is SharedMemoryVariable))
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.String, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.String]);
                //Tolto per variabili condivise
                if (!(m_variable is SharedMemoryVariable))
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Time, RalroVio.Controls.Pin.TypeStrings[(int)RalroVio.Controls.Pin.Types.Time]);
            }

            // Shared variables on PLCs other than StandAlone get no array types.
            if (!(m_variable is SharedMemoryVariable))
            {
                if ((plc == null || !(plc is StandAlonePLC)))
                {
                    // Nine array forms, including the 24-, 48- and 8-bit arrays missing from the
                    // StandAlone list.
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.SingleArray, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.SingleArray));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.FloatArray, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.FloatArray));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.SignedInteger16Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.SignedInteger16Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.UnsignedInteger16Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.UnsignedInteger16Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Integer24Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.Integer24Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Unsigned24Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.Unsigned24Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Integer48Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.Integer48Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Unsigned48Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.Unsigned48Array));
                    cmbTypes.AddItem((int)RalroVio.Controls.Pin.Types.Integer8Array, RalroVio.Controls.Pin.GetTextType(RalroVio.Controls.Pin.Types.Integer8Array));
                }
            }
            // id and id2 are per-structure offsets stepped by DataStruct, and typeId collects the
            // key to preselect. For the first structure id is 0, so its key is just Structure. For
            // the second structure id is DataStruct, so its key is DataStruct ORed with Structure.
            int id = 0;
            int id2 = 0;
            int typeId = 0;
            // Intero
            if (!(m_variable is SharedMemoryVariable))
            {
                // Structures are listed only for non-shared variables on PLCs that are not
                // StandAlone.
                if (plc == null || !(plc is StandAlonePLC))
                {

                    // Add a list structure type
                    foreach (StructType structure in m_project.Structures)
                    {
                        // Each structure gets two item keys: the Structure type code ORed with a
                        // per-structure offset, and for its array form IntegerArray plus the 0x100
                        // flag. btnOK_Click masks the key to its low byte to get the Pin type and
                        // tests 0x100 to tell the array form apart.
                        cmbTypes.AddItem(( id | (int)Pin.Types.Structure)  , structure.Name);
                        cmbTypes.AddItem( (id2 | 0x100 | (int)Pin.Types.IntegerArray)   , structure.Name + " Array");

                        // A low nibble equal to Structure marks a structure variable; the entry
                        // whose name matches becomes the key to preselect.
                        if (((int)variable.Type & 0x0f) == (int)RalroVio.Controls.Pin.Types.Structure)
                        {
                            if (structure.Name == variable.StructureName)
                                typeId = (id | (int)Pin.Types.Structure);
                        }
                        // A variable stored as IntegerArray is taken as an array of the structure
                        // named in StructureName.
                        if (variable.Type == Pin.Types.IntegerArray)
                        {
                            if (structure.Name == variable.StructureName)
                                typeId = (id2 | 0x100 | (int)Pin.Types.IntegerArray);
                        }
                        // Stepping both offsets gives each structure distinct keys, so two
                        // structures are never confused by key.
                        id = id + (int)RalroVio.Controls.Pin.Types.DataStruct;
                        // From the second structure onward id2 keeps the 0x100 flag; the AddItem
                        // call ORs it in anyway for the first.
                        id2 = (id2 + (int)RalroVio.Controls.Pin.Types.DataStruct) | 0x100;
                    }
                }
            }
            // Memory and access lists exist only for non-shared variables; shared ones reuse
            // cmbAccess as a PLC picker below.
            if (!(m_variable is SharedMemoryVariable))
            {
                //Modifica: lo stand alone ha solamente variabili constanti e in RAM
                cmbMemory.AddItem(Variable.MemoryTypes.VOLATILE, App.Resources.GetString("STRING_MEMORIES_VOLATILE"));
                // StandAlone offers NOTVOLATILE only when the first board reports an RTC chip; ROM
                // is always offered.
                if (plc != null && plc is StandAlonePLC)
                {
                    if ((plc.Boards.boardslist[0] as BoardBase).RTCChipExists)
                    {
                        cmbMemory.AddItem(Variable.MemoryTypes.NOTVOLATILE, App.Resources.GetString("STRING_MEMORIES_NOTVOLATILE"));
                    }
                    cmbMemory.AddItem(Variable.MemoryTypes.ROM, App.Resources.GetString("STRING_MEMORIES_ROM"));
                }
                else if (plc != null && plc is DDCCompact)
                {
                    // On a DDCCompact the same two memory codes are shown with different resource
                    // texts, and ROM comes first.
                    cmbMemory.AddItem(Variable.MemoryTypes.ROM, App.Resources.GetString("STRING_MEMORIES_NOTVOLATILEONLYPROTOCOL"));
                    cmbMemory.AddItem(Variable.MemoryTypes.NOTVOLATILE, App.Resources.GetString("STRING_MEMORIES_NOTVOLATILEPOWER"));
                }
                else
                {                
                    cmbMemory.AddItem(Variable.MemoryTypes.NOTVOLATILE, App.Resources.GetString("STRING_MEMORIES_NOTVOLATILE"));
                    cmbMemory.AddItem(Variable.MemoryTypes.ROM, App.Resources.GetString("STRING_MEMORIES_ROM"));
                }

                // Access keys: 0 is read-only and 1 is writable; btnOK_Click sets Writeable only
                // for key 1.
                cmbAccess.AddItem(0, App.Resources.GetString("STRING_VARIABLE_READONLY"));
                cmbAccess.AddItem(1, App.Resources.GetString("STRING_VARIABLE_WRITEABLE"));
                // cmbAccess is filled before this line because the memory handler selects access
                // item 0 when ROM is chosen.
                cmbMemory.SelectedItem = m_variable.MemoryType;
                // Structure and IntegerArray variables keep the structure key found in the loop;
                // every other type is selected by its raw type code.
                if (m_variable.Type != Pin.Types.Structure && m_variable.Type != Pin.Types.IntegerArray)
                    typeId = (int)m_variable.Type;
                // Set before the type is selected at the end, so for scalar types the type handler
                // can replace it with the type's own length.
                txtLen.Value = m_variable.Len;

                // Writable only when both flags are set; any other combination shows read-only.
                if ((m_variable.Readable) && (m_variable.Writeable))
                    cmbAccess.SelectedItem = 1;
                else
                    cmbAccess.SelectedItem = 0;
            }
            else
            {
                // For shared variables this list picks the source PLC instead. It is keyed by PLC
                // Code and excludes StandAlone PLCs, and btnOK_Click casts the key to byte as
                // Source.
                lblAccess.Text = App.Resources.GetString("STRING_VARIABLE_PLCSOURCE");
                foreach (PLC currPlc in project.PLCs)
                {
                    if (!(currPlc is StandAlonePLC))
                        cmbAccess.AddItem(currPlc.Code, currPlc.ToString());
                }
                if (cmbAccess.SelectedItem == null)
                    cmbAccess.SelectedItem = cmbAccess.SelectedIndex = 0;
                // Selects the stored source, replacing the default set just above.
                cmbAccess.SelectedItem = ((SharedMemoryVariable)m_variable).Source;

                if (m_variable.Type != Pin.Types.Structure && m_variable.Type != Pin.Types.IntegerArray)
                    typeId = (int)m_variable.Type;

                // Memory, length and default value are hidden because btnOK_Click forces SHARED
                // memory and an empty default for shared variables.
                cmbMemory.Visible = false;
                txtLen.Visible=false;
                txtValue.Visible = false;
                lblLen.Visible=false;
                lblMemory.Visible = false;
                lblValue.Visible = false;
            }

            // Attached after all lists are filled and before the initial type is selected, so that
            // selection goes through the handler.
            cmbTypes.SelectIndexChanged +=new SelectBox.SelectIndexChangedDelegate(cmbTypes_SelectIndexChanged);
            cmbTypes.SelectedItem = typeId;
            txtName.Text = m_variable.Name;
            txtRemark.Text = m_variable.Remark;
            txtValue.Text = m_variable.DefaultValue;
            #endregion
        }

        /// <summary>
        /// Releases all resources used by this form.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here; the child controls belong to the
            // form's Controls collection.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes component for this form.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIModifyVariable));
            this.lblRemark = new System.Windows.Forms.Label();
            this.txtRemark = new RalroVio.Controls.ExTextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new RalroVio.Controls.ExTextBox();
            this.lblType = new System.Windows.Forms.Label();
            this.cmbTypes = new RalroVio.Controls.SelectBox();
            this.lblAccess = new System.Windows.Forms.Label();
            this.cmbAccess = new RalroVio.Controls.SelectBox();
            this.lblValue = new System.Windows.Forms.Label();
            this.txtValue = new RalroVio.Controls.ExTextBox();
            this.lblMemory = new System.Windows.Forms.Label();
            this.cmbMemory = new RalroVio.Controls.SelectBox();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnEU = new RalroVio.Controls.exButton();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.lblLen = new System.Windows.Forms.Label();
            this.txtLen = new RalroVio.Controls.ExTextBox();
            this.help = new System.Windows.Forms.HelpProvider();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblRemark
            // 
            resources.ApplyResources(this.lblRemark, "lblRemark");
            this.lblRemark.Name = "lblRemark";
            // 
            // txtRemark
            // 
            this.txtRemark.BackColor = System.Drawing.SystemColors.Window;
            this.txtRemark.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtRemark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtRemark.Filter = RalroVio.Controls.ExTextBox.Filters.All;
            this.txtRemark.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtRemark, "txtRemark");
            this.txtRemark.Name = "txtRemark";
            this.txtRemark.Value = "";
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // txtName
            // 
            this.txtName.BackColor = System.Drawing.SystemColors.Window;
            this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.All;
            this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.Value = "";
            // 
            // lblType
            // 
            resources.ApplyResources(this.lblType, "lblType");
            this.lblType.Name = "lblType";
            // 
            // cmbTypes
            // 
            this.cmbTypes.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTypes.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTypes.BackEndColor = System.Drawing.Color.White;
            this.cmbTypes.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTypes.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypes.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypes.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTypes.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTypes.DrawBorder = true;
            this.cmbTypes.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTypes, "cmbTypes");
            this.cmbTypes.MaxItems = 8;
            this.cmbTypes.Name = "cmbTypes";
            this.cmbTypes.Radius = 0;
            this.cmbTypes.SelectedIndex = -1;
            this.cmbTypes.SelectedItem = null;
            // 
            // lblAccess
            // 
            resources.ApplyResources(this.lblAccess, "lblAccess");
            this.lblAccess.Name = "lblAccess";
            // 
            // cmbAccess
            // 
            this.cmbAccess.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAccess.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAccess.BackEndColor = System.Drawing.Color.White;
            this.cmbAccess.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbAccess.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccess.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccess.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbAccess.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbAccess.DrawBorder = true;
            this.cmbAccess.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAccess, "cmbAccess");
            this.cmbAccess.MaxItems = 8;
            this.cmbAccess.Name = "cmbAccess";
            this.cmbAccess.Radius = 0;
            this.cmbAccess.SelectedIndex = -1;
            this.cmbAccess.SelectedItem = null;
            // 
            // lblValue
            // 
            resources.ApplyResources(this.lblValue, "lblValue");
            this.lblValue.Name = "lblValue";
            // 
            // txtValue
            // 
            this.txtValue.BackColor = System.Drawing.SystemColors.Window;
            this.txtValue.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.All;
            this.txtValue.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtValue, "txtValue");
            this.txtValue.Name = "txtValue";
            this.txtValue.Value = "";
            this.txtValue.LostFocus += new System.EventHandler(this.txtValue_LostFocus);
            // 
            // lblMemory
            // 
            resources.ApplyResources(this.lblMemory, "lblMemory");
            this.lblMemory.Name = "lblMemory";
            // 
            // cmbMemory
            // 
            this.cmbMemory.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMemory.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMemory.BackEndColor = System.Drawing.Color.White;
            this.cmbMemory.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMemory.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMemory.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMemory.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMemory.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMemory.DrawBorder = true;
            this.cmbMemory.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMemory, "cmbMemory");
            this.cmbMemory.MaxItems = 8;
            this.cmbMemory.Name = "cmbMemory";
            this.cmbMemory.Radius = 0;
            this.cmbMemory.SelectedIndex = -1;
            this.cmbMemory.SelectedItem = null;
            this.cmbMemory.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbMemory_SelectIndexChanged);
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnEU);
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Near;
            // 
            // btnEU
            // 
            resources.ApplyResources(this.btnEU, "btnEU");
            this.btnEU.BackColor = System.Drawing.SystemColors.Control;
            this.btnEU.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
            this.btnEU.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
            this.btnEU.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
            this.btnEU.Caption = "EU";
            this.btnEU.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnEU.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnEU.ForeColor = System.Drawing.Color.White;
            this.btnEU.Name = "btnEU";
            this.btnEU.Radius = 9;
            this.btnEU.TrasparentColor = System.Drawing.Color.Purple;
            this.btnEU.Click += new System.EventHandler(this.btnEU_Click);
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblLen
            // 
            resources.ApplyResources(this.lblLen, "lblLen");
            this.lblLen.Name = "lblLen";
            // 
            // txtLen
            // 
            this.txtLen.BackColor = System.Drawing.SystemColors.Window;
            this.txtLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.All;
            this.txtLen.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtLen, "txtLen");
            this.txtLen.Name = "txtLen";
            this.txtLen.Value = "";
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // UIModifyVariable
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.txtLen);
            this.Controls.Add(this.cmbMemory);
            this.Controls.Add(this.txtValue);
            this.Controls.Add(this.cmbAccess);
            this.Controls.Add(this.cmbTypes);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.txtRemark);
            this.Controls.Add(this.lblLen);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lblMemory);
            this.Controls.Add(this.lblValue);
            this.Controls.Add(this.lblAccess);
            this.Controls.Add(this.lblType);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.lblRemark);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIModifyVariable";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #region FORM METHODS
        /// <summary>
        /// Checks run in this order: empty name, array length, then a name clash. Each failure
        /// shows a message and returns with the variable unchanged.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            //Check name
            if (txtName.Text == String.Empty)
            {
                MessageBox.Show(App.Resources.GetString("MESSAGE_NAMEMISSING"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
                return;
            }
            // As grouped, this rejects an array type with length 0, or a length above 9999 for any
            // type.
            if (((int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem & (int)RalroVio.Controls.Pin.Types.Array) != 0 &&
                (ushort)txtLen.Value == 0 || (ushort)txtLen.Value > 9999)
            {
                MessageBox.Show(App.Resources.GetString("MESSAGE_WRONGARRAYLEN"), App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Wait cursor covers the name scan; it is set back to Arrow before the clash message
            // and at the end.
            Cursor = Cursors.WaitCursor;
            //Check if variable name already exists
            foreach (Variable currVariable in m_variables)
                if ((currVariable != m_variable) && (currVariable.Name.ToUpper() == txtName.Text.ToUpper()))
                {
                    Cursor = Cursors.Arrow;
                    MessageBox.Show(App.Resources.GetString("MESSAGE_VARIABLEALREADYEXISTS"),App.Resources.GetString("MESSAGE_CAPTION_VARIABLE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
                    return;
                }
            // Fields are written only after every check passes, so a rejected OK leaves them
            // untouched.
            m_variable.Name = txtName.Text;
            m_variable.Remark = txtRemark.Text;
            // The low byte of the key is the Pin type. This drops the 0x100 array flag from
            // structure keys, so the structure is recovered from the shown text below.
            m_variable.Type = (RalroVio.Controls.Pin.Types)((int)cmbTypes.SelectedItem & 0xFF);
            
            if ((((int)m_variable.Type & 0x0f) == (int)RalroVio.Controls.Pin.Types.Structure))
            {
                string TypeName = string.Empty;

                // The 0x100 flag marks the " Array" entry; keeping the text before the first space
                // removes that suffix and leaves the structure name.
                if ((((int)cmbTypes.SelectedItem) & 0x100) != 0)
                    TypeName = cmbTypes.SelectedText.Split(' ')[0];
                else
                    TypeName = cmbTypes.SelectedText;

                // StructureLen comes from the project's current definition of the named structure.
                m_variable.StructureLen = m_project.GetStructure(TypeName).Len();
                m_variable.StructureName = TypeName;
            }
            // Readable is always set; only Writeable follows the access choice.
            if (!(m_variable is SharedMemoryVariable))
            {
                m_variable.MemoryType = (Variable.MemoryTypes)cmbMemory.SelectedItem;
                m_variable.Len = (ushort)txtLen.Value;
                m_variable.Readable = true;
                m_variable.Writeable = ((int)cmbAccess.SelectedItem == 1);
                m_variable.DefaultValue = txtValue.Text;
            }
            else
            {
                ((PLCSketch.SharedMemoryVariable)(m_variable)).Source = (byte)cmbAccess.SelectedItem;
                // Shared variables always get SHARED memory, full access and an empty default
                // value.
                m_variable.MemoryType = PLCSketch.Variable.MemoryTypes.SHARED;
                m_variable.Readable = true;
                m_variable.Writeable = true;                
                m_variable.DefaultValue = "";
            }
            Cursor = Cursors.Arrow;
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Only type and limits need restoring, since the type handler and the EU button write them
        /// before OK and every other field is written by OK alone.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            m_variable.Type = m_originaltype;
            m_variable.MinValue = m_originalminvalue;
            m_variable.MaxValue = m_originalmaxvalue;
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Shows the value field and picks its input filter from the selected key. Bit gets a
        /// one-character binary filter and the 24-bit types an 8-character limit. MaxLength is set
        /// only in some branches, so other types keep the last limit set.
        /// </summary>
        private void ActiveValue()
        {
            txtValue.Visible = true;
            lblValue.Visible = true;
            if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Single)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Bit;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Float)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Number;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.UnsignedInteger16)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedWord;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Integer16)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Word;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Signed24)
            {
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Dword;
                txtValue.MaxLength = 8;
            }
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Unsigned24)
            {
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedDword;
                txtValue.MaxLength = 8;
            }
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Signed48)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Dword;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Unsigned48)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedDword;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Integer8)
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.DateTime;
            else if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Bit)
            {
                txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.Binary;
                txtValue.MaxLength = 1;
            }
            else if (((int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem & 0xF0) != 0)
            {
                RalroVio.Controls.Pin.Types toCheck = ((RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem) & ~RalroVio.Controls.Pin.Types.Array;
                if ((RalroVio.Controls.Pin.IsIntegerType(toCheck)) && (RalroVio.Controls.Pin.IsSignedType(toCheck)))
                {
                    txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.IntegerArrays;
                    txtValue.MaxLength = 2000;
                }
                else if ((RalroVio.Controls.Pin.IsIntegerType(toCheck)) && (!RalroVio.Controls.Pin.IsSignedType(toCheck)))
                {
                    txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedArrays;
                    txtValue.MaxLength = 2000;
                }
                else
                {
                    txtValue.Filter = RalroVio.Controls.ExTextBox.Filters.AlphaNumericPlusSpace;
                    txtValue.MaxLength = 2000;
                }
            }
        }


        /// <summary>
        /// ROM forces read-only, locks access and shows the value. NOTVOLATILE shows the value and
        /// leaves access as it is. Any other memory type unlocks access and hides the value. With
        /// no selection nothing changes.
        /// </summary>
        private void cmbMemory_SelectIndexChanged(object sender, EventArgs e)
        {
            if (cmbMemory.SelectedItem != null)
            {
                if ((Variable.MemoryTypes)cmbMemory.SelectedItem == Variable.MemoryTypes.ROM)
                {
                    cmbAccess.SelectedItem = 0;
                    cmbAccess.Enabled = false;
                    ActiveValue();
                }
                else if((Variable.MemoryTypes)cmbMemory.SelectedItem == Variable.MemoryTypes.NOTVOLATILE)
                    ActiveValue();
                else
                {
                    cmbAccess.Enabled = true;
                    txtValue.Visible = false;
                    lblValue.Visible = false;
                }
            }
        }

        private void cmbTypes_SelectIndexChanged(object sender, EventArgs e)
        {
            // Re-runs the memory logic so the value field and its filter follow the new type.
            cmbMemory_SelectIndexChanged(null, null);
            // Set length
            if ((((int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem) & 0xF0) == 0)
            {
                // Scalar structure keys take their length from the project structure named by the
                // shown text.
                if ((((int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem) & 0x0f) == ((int)RalroVio.Controls.Pin.Types.Structure))
                {
                    // Structure
                    txtLen.Value = m_project.GetStructure(cmbTypes.SelectedText).Len();
                }
                else
                {
                    // Other scalars take a fixed length from TypeLen, indexed by the low byte of
                    // the key.
                    txtLen.Text = RalroVio.Controls.Pin.TypeLen[(int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem & 0xff] .ToString();
                }

                lblLen.Visible = false;
                txtLen.Visible = false;
                txtValue.Multiline = false;
                btnEU.Visible = true;
                // Single-line value field; arrays below double the height to 34 for multiline
                // input.
                txtValue.Height = 17;

                //Imposta il valore minimo e massimo della variabile se è stato cambiato il tipo
                if ( m_originaltype != (RalroVio.Controls.Pin.Types)((int)cmbTypes.SelectedItem & 0xFF) )
                {
                    m_variable.MinValue = RalroVio.Controls.Pin.MinValues [(int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem & 0xff];
                    m_variable.MaxValue = RalroVio.Controls.Pin.MaxValues [(int)(RalroVio.Controls.Pin.Types)cmbTypes.SelectedItem & 0xff];
                }
                else
                {
                    m_variable.MinValue = m_originalminvalue ;
                    m_variable.MaxValue = m_originalmaxvalue ;
                }
            }
            else
            {
                // Array types show the editable length and hide the EU button, so limits are not
                // edited for arrays.
                txtLen.Visible = true;
                lblLen.Visible = true;
                btnEU.Visible = false;
                txtValue.AcceptsReturn = false;
                txtValue.Multiline = true;
                txtValue.Height = 34;

            }
        }
        #endregion

        /// <summary>
        /// Clamps only the 24-bit types, and out-of-range input becomes 0. Signed24 accepts
        /// -8388608 to 8388607, since 2^23 is 8388608, and Unsigned24 accepts up to 16777215.
        /// </summary>
        private void txtValue_LostFocus(object sender, System.EventArgs e)
        {
            txtValue.Value = txtValue.Value;	// Update the value
            if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Signed24)
            {
                if ((int)txtValue.Value < -Math.Pow(2, 23) || (int)txtValue.Value > (Math.Pow(2, 23) - 1))
                    txtValue.Value = 0;
            }
            if ((int)cmbTypes.SelectedItem == (int)RalroVio.Controls.Pin.Types.Unsigned24)
            {
                if ((uint)txtValue.Value < 0 || (uint)txtValue.Value > (Math.Pow(2, 24) - 1))
                    txtValue.Value = 0;
            }
        }

        private void btnEU_Click(object sender, System.EventArgs e)
        {
            // The pending type is written into the variable so the EU dialog works with the
            // selected type; Cancel restores it from m_originaltype.
            if (m_variable.Type != (RalroVio.Controls.Pin.Types)((int)cmbTypes.SelectedItem & 0xFF))
            {
                m_variable.Type = (RalroVio.Controls.Pin.Types)((int)cmbTypes.SelectedItem & 0xFF);
            }

            // The dialog receives the same variable object and is shown modal, owned by this form.
            UIEUVariable f = new UIEUVariable(m_variable);
            f.ShowDialog(this);
        }
    }
}
