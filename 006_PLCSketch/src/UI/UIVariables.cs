/*
 * A WinForms dialog that lists variables and lets the user add, modify, delete, copy and paste
 * them. The constructor fills a ListView from the supplied collection, keeping only the kinds
 * selected by the filter bits, and tags each row with its Variable. The parent object (an
 * FBDProgram, a PLC, or otherwise a Project for shared variables) decides which collection, ID
 * source and PLC each edit uses. Every edit that creates or moves a variable goes the same way:
 * PLC.Allocate, then a check that Reference is not -1, then the row, the collection and
 * Project.SaveNoDeep. The context menu and the Modify/Delete buttons are enabled again on each
 * selection change.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using System.Drawing;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIVariables : System.Windows.Forms.Form
	{
		/// <summary>
		/// Bit flags tested with a bitwise AND. ALLMEMORY (15) includes the MEMORY bit 0x01 but
		/// neither IO (0x10) nor ALARMS (0x40), while ALL (255) includes all three.
		/// </summary>
		public enum Filter : int { ALL=255, ALLMEMORY=15, MEMORY=0x01, IO=0x10, ALARMS=0x40 };

		/// <summary>
		/// The caller's collection. A variable created by Add or Paste is appended here only after
		/// its allocation leaves Reference other than -1.
		/// </summary>
		private ArrayList m_variables;
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ColumnHeader colType;
		private System.Windows.Forms.ColumnHeader colRW;
		private System.Windows.Forms.ColumnHeader colAddress;
		private System.Windows.Forms.ListView lswVariables;
		private RalroVio.Controls.exButton btnAdd;
		private RalroVio.Controls.exButton btnDelete;
		private RalroVio.Controls.exButton btnModify;
		private System.Windows.Forms.ColumnHeader colMemoryType;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnClose;

        private System.Windows.Forms.ContextMenu m_mnu;    
        /// <summary>
        /// An FBDProgram, a PLC or a Project. Any value that is neither of the first two is cast to
        /// Project, and for a Project the listed variables are cast to SharedMemoryVariable.
        /// </summary>
        private object m_parent;
        private RalroVio.Controls.GraphicMenuItem m_mnuCopy;
        private RalroVio.Controls.GraphicMenuItem m_mnuPaste;
        private RalroVio.Controls.GraphicMenuItem m_mnuDelete;
        /// <summary>
        /// Set by Copy and read by Paste, which works on a clone of it. It stays null until a
        /// MemoryVariable has been copied, and Paste does nothing while it is null.
        /// </summary>
        private MemoryVariable m_copyvariable;

        private System.Windows.Forms.ImageList imlMenu;
		// Required designer variable.
		private System.ComponentModel.IContainer components;
        public HelpProvider help;
        private ColumnHeader colRemark;

        /// <summary>
        /// The values are indices into imlMenu.Images: 0 for the delete icon and 1 for the copy
        /// icon.
        /// </summary>
        private enum MenuImages { Image_Delete, Image_Copy };

        /// <summary>
        /// Event handlers are attached after InitializeComponent, because the list view and buttons
        /// exist only once it has run. CreateMenu must also come after it, since it reads imlMenu.
        /// </summary>
        public UIVariables(ArrayList variables, object parent, Filter filter, string title, bool addenabled)
		{
			m_variables = variables;
            m_parent = parent;
            m_copyvariable = null;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            lswVariables.SelectedIndexChanged += new EventHandler(lswVariables_SelectedIndexChanged);
            lswVariables.DoubleClick += new EventHandler(lswVariables_DoubleClick);

            CreateMenu();

            this.KeyPress += new KeyPressEventHandler(UIVariables_KeyPress);
            this.KeyDown += new KeyEventHandler(UIVariables_KeyDown);
            // The same key handlers are attached to the form and to the list view, so the
            // shortcuts work whichever of the two receives the key.
            lswVariables.KeyPress += new KeyPressEventHandler(UIVariables_KeyPress);
            lswVariables.KeyDown += new KeyEventHandler(UIVariables_KeyDown);

            // The checks run in order, and each variable gets at most one row. With filter
            // ALLMEMORY (15), 15 & 0x40 is 0, so alarms are skipped, while 15 & 0x01 is 1, so
            // plain memory variables are listed. IO variables are skipped because 15 & 0x10 is 0.
            // Alarm variables are kept out of the MEMORY branch, so only the ALARMS bit can show
            // them.
            foreach (Variable v in variables)
            {
                if (((filter & Filter.ALARMS) != 0) && (v is AlarmVariable))
                    AddVariable(v, -1);
                else if (((filter & Filter.MEMORY) != 0) && (v is MemoryVariable) && !(v is AlarmVariable))
                    AddVariable(v, -1);
                else if (((filter & Filter.IO) != 0) && (v is IOVariable))
                    AddVariable(v, -1);
            }

            this.Text = title;
            // Add and Delete are shown only when addenabled is true. Modify keeps its designer
            // visibility.
            btnAdd.Visible = addenabled;
            btnDelete.Visible = addenabled;
            btnAdd.Visible = addenabled;

            // A Project parent means the dialog is editing shared variables, so it gets the
            // shared-variables help page. Every other parent gets the general one.
            if ((parent != null) && (parent is Project))
            {
                help.SetHelpKeyword(this, "variables_shared.htm");
            }
            else
            {
                help.SetHelpKeyword(this, "variables_intro.htm");
            }
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIVariables));
            this.lswVariables = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colType = new System.Windows.Forms.ColumnHeader();
            this.colRW = new System.Windows.Forms.ColumnHeader();
            this.colMemoryType = new System.Windows.Forms.ColumnHeader();
            this.colAddress = new System.Windows.Forms.ColumnHeader();
            this.colRemark = new System.Windows.Forms.ColumnHeader();
            this.m_mnu = new System.Windows.Forms.ContextMenu();
            this.btnAdd = new RalroVio.Controls.exButton();
            this.btnDelete = new RalroVio.Controls.exButton();
            this.btnModify = new RalroVio.Controls.exButton();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnClose = new RalroVio.Controls.exButton();
            this.imlMenu = new System.Windows.Forms.ImageList(this.components);
            this.help = new System.Windows.Forms.HelpProvider();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswVariables
            // 
            resources.ApplyResources(this.lswVariables, "lswVariables");
            this.lswVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lswVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colType,
            this.colRW,
            this.colMemoryType,
            this.colAddress,
            this.colRemark});
            this.lswVariables.ContextMenu = this.m_mnu;
            this.lswVariables.FullRowSelect = true;
            this.lswVariables.GridLines = true;
            this.lswVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.help.SetHelpKeyword(this.lswVariables, resources.GetString("lswVariables.HelpKeyword"));
            this.help.SetHelpNavigator(this.lswVariables, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lswVariables.HelpNavigator"))));
            this.lswVariables.MultiSelect = false;
            this.lswVariables.Name = "lswVariables";
            this.help.SetShowHelp(this.lswVariables, ((bool)(resources.GetObject("lswVariables.ShowHelp"))));
            this.lswVariables.UseCompatibleStateImageBehavior = false;
            this.lswVariables.View = System.Windows.Forms.View.Details;
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // colType
            // 
            resources.ApplyResources(this.colType, "colType");
            // 
            // colRW
            // 
            resources.ApplyResources(this.colRW, "colRW");
            // 
            // colMemoryType
            // 
            resources.ApplyResources(this.colMemoryType, "colMemoryType");
            // 
            // colAddress
            // 
            resources.ApplyResources(this.colAddress, "colAddress");
            // 
            // colRemark
            // 
            resources.ApplyResources(this.colRemark, "colRemark");
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.BackColor = System.Drawing.SystemColors.Window;
            this.btnAdd.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnAdd.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnAdd.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnAdd.Caption = "Aggiungi";
            this.btnAdd.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAdd.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAdd.ForeColor = System.Drawing.Color.White;
            this.btnAdd.Image = global::PLCSketch.Properties.Resources.piu;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Radius = 9;
            this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.BackColor = System.Drawing.SystemColors.Window;
            this.btnDelete.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnDelete.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnDelete.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnDelete.Caption = "Elimina";
            this.btnDelete.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDelete.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnDelete.ForeColor = System.Drawing.Color.White;
            this.btnDelete.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Radius = 9;
            this.btnDelete.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnModify
            // 
            resources.ApplyResources(this.btnModify, "btnModify");
            this.btnModify.BackColor = System.Drawing.SystemColors.Window;
            this.btnModify.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnModify.Caption = "Modifica";
            this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnModify.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnModify.ForeColor = System.Drawing.Color.White;
            this.btnModify.Image = global::PLCSketch.Properties.Resources.modify;
            this.btnModify.Name = "btnModify";
            this.btnModify.Radius = 9;
            this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
            this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnClose);
            this.panBottom.Controls.Add(this.btnAdd);
            this.panBottom.Controls.Add(this.btnModify);
            this.panBottom.Controls.Add(this.btnDelete);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.BackColor = System.Drawing.SystemColors.Control;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnClose.Caption = "Chiudi";
            this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Abort;
            this.btnClose.ForeColor = System.Drawing.Color.White;
            this.btnClose.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 8;
            this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // imlMenu
            // 
            this.imlMenu.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlMenu.ImageStream")));
            this.imlMenu.TransparentColor = System.Drawing.Color.Purple;
            this.imlMenu.Images.SetKeyName(0, "");
            this.imlMenu.Images.SetKeyName(1, "");
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // UIVariables
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lswVariables);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIVariables";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

        /// <summary>
        /// Builds the context menu: Copy, Paste, a "-" separator, then Delete. All items share the
        /// same two-colour background, and the icons are picked through MenuImages.
        /// </summary>
        private void CreateMenu()
        {
            Color mbg1 = Color.FromArgb(230, 230, 230), mbg2 = Color.White;

            m_mnuCopy = new GraphicMenuItem(App.Resources.GetString("MENU_VARIABLES_COPY"), this.imlMenu.Images[(int)MenuImages.Image_Copy], SystemInformation.MenuFont);
            m_mnuCopy.BackgroudColorLeft = mbg1;
            m_mnuCopy.BackgroudColorRight = mbg2;
            m_mnuCopy.Click += new System.EventHandler(m_mnuCopy_Click);
            this.m_mnu.MenuItems.Add(m_mnuCopy);

            m_mnuPaste = new GraphicMenuItem(App.Resources.GetString("MENU_VARIABLES_PASTE"), null, SystemInformation.MenuFont);
            m_mnuPaste.BackgroudColorLeft = mbg1;
            m_mnuPaste.BackgroudColorRight = mbg2;
            // Paste starts disabled and is enabled only by a successful Copy.
            m_mnuPaste.Enabled = false;
            m_mnuPaste.Click += new System.EventHandler(m_mnuPaste_Click);
            this.m_mnu.MenuItems.Add(m_mnuPaste);

            GraphicMenuItem menu;
            menu = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            menu.BackgroudColorLeft = mbg1;
            menu.BackgroudColorRight = mbg2;
            this.m_mnu.MenuItems.Add(menu);

            m_mnuDelete = new GraphicMenuItem(App.Resources.GetString("MENU_VARIABLES_DELETE"), this.imlMenu.Images[(int)MenuImages.Image_Delete], SystemInformation.MenuFont);
            m_mnuDelete.BackgroudColorLeft = mbg1;
            m_mnuDelete.BackgroudColorRight = mbg2;
            m_mnuDelete.Enabled = false;
            // Delete from the menu runs the same handler as the Delete button, so the protection
            // check and the confirmation prompt apply to both.
            m_mnuDelete.Click += new System.EventHandler(this.btnDelete_Click);
            this.m_mnu.MenuItems.Add(m_mnuDelete);
        }

        /// <summary>
        /// Copies only when the selected row's Tag is a MemoryVariable. Any other selection leaves
        /// both the earlier copy and the Paste state unchanged.
        /// </summary>
        private void m_mnuCopy_Click(object sender, EventArgs e)
        {
            if ((lswVariables.SelectedItems.Count > 0) && (lswVariables.SelectedItems[0].Tag is MemoryVariable))
            {
                m_copyvariable = (MemoryVariable)lswVariables.SelectedItems[0].Tag;
                m_mnuPaste.Enabled = true;
            }
        }

        /// <summary>
        /// Pastes a clone of the copied variable into the current parent. It gives the clone fresh
        /// IDs and a name that is not yet used, saves, allocates the clone in a PLC, and keeps it
        /// only if allocation set Reference to something other than -1.
        /// </summary>
        private void m_mnuPaste_Click(object sender, EventArgs e)
        {
            PLC plc = null;

            if (m_copyvariable != null)
            {
                this.Cursor = Cursors.WaitCursor;

                // The clone is given new IDs below, so the pasted variable does not share UniqueID
                // or ID with its source.
                MemoryVariable newvar = (MemoryVariable)m_copyvariable.Clone(); 

                if (m_parent is FBDProgram)
                {
                    newvar.UniqueID = ((FBDProgram)m_parent).PLC.GetNewUniqueID();
                    newvar.ID = ((FBDProgram)m_parent).GetNewVariableID();
                    plc = ((FBDProgram)m_parent).PLC;
                    // For a name longer than one character, one trailing digit is dropped, and
                    // then 1, 2, 3… are appended until GetVariableByName finds no match. For
                    // example, "Temp3" becomes the base "Temp" and the first free name among
                    // "Temp1", "Temp2"… is used. "Temp12" strips only one digit, so the tries are
                    // "Temp11", "Temp12"…
                    string strname = m_copyvariable.Name;
                    if (strname.Length > 1)
                    {
                        if (char.IsNumber(strname[strname.Length - 1]))
                            strname = strname.Substring(0, strname.Length - 1);
                    }
                    for (int i = 1; i < int.MaxValue; i++)
                    {
                        newvar.Name = strname + i.ToString();
                        if (((FBDProgram)m_parent).GetVariableByName(newvar.Name) == null)
                            break;
                    }
                }
                else if (m_parent is PLC)
                {
                    newvar.UniqueID = ((PLC)m_parent).GetNewUniqueID();
                    newvar.ID = ((PLC)m_parent).GetNewVariableID();
                    plc = (PLC)m_parent;
                    string strname = m_copyvariable.Name;
                    if (strname.Length > 1)
                    {
                        if (char.IsNumber(strname[strname.Length - 1]))
                            strname = strname.Substring(0, strname.Length - 1);
                    }
                    for (int i = 1; i < int.MaxValue; i++)
                    {
                        newvar.Name = strname + i.ToString();
                        if (((PLC)m_parent).GetVariableByName(newvar.Name) == null)
                            break;
                    }
                }
                else
                {
                    // Shared variables get only a new ID, not a UniqueID. The target PLC is the
                    // project PLC whose code equals the clone's Source.
                    newvar.ID = ((Project)m_parent).GetNewVariableID();
                    plc = ((Project)m_parent).GetPLCByCode(((SharedMemoryVariable)newvar).Source);
                    string strname = m_copyvariable.Name;
                    if (strname.Length > 1)
                    {
                        if (char.IsNumber(strname[strname.Length - 1]))
                            strname = strname.Substring(0, strname.Length - 1);
                    }
                    for (int i = 1; i < int.MaxValue; i++)
                    {
                        newvar.Name = strname + i.ToString();
                        if (((Project)m_parent).GetVariableByName(newvar.Name) == null)
                            break;
                    }
                }

                // The project is saved once before allocation. After a successful allocation it is
                // saved a second time, further down.
                if (m_parent is FBDProgram)
                    Project.SaveNoDeep(((FBDProgram)m_parent).PLC.Project, ((FBDProgram)m_parent).PLC);
                else if (m_parent is PLC)
                    Project.SaveNoDeep(((PLC)m_parent).Project, ((PLC)m_parent));
                else if (m_parent is Project)
                    Project.SaveNoDeep((Project)m_parent, plc);

                // A Reference still equal to -1 after Allocate means the clone was not placed. In
                // that case no row is added, and the block below skips both the collection and the
                // second save.
                if ((m_parent is FBDProgram) || (m_parent is PLC))
                {
                    plc.Allocate(newvar);
                    if (newvar.Reference != -1)
                        AddVariable(newvar, -1);
                }
                else
                {
                    // The last PLC whose Code matches Source is used. If none matches, the clone
                    // is never allocated, so it is dropped.
                    PLC tplc = null;
                    foreach (PLC p in ((Project)m_parent).PLCs)
                    {
                        if (p.Code == ((SharedMemoryVariable)newvar).Source)
                            tplc = p;
                    }
                    if (tplc != null)
                    {
                        tplc.Allocate(newvar);
                        if (newvar.Reference != -1)
                            AddVariable(newvar, -1);
                    }
                }

                // Only an allocated clone joins m_variables. For an FBDProgram parent the program
                // is passed to the save as well.
                if (newvar.Reference != -1)
                {
                    m_variables.Add(newvar);

                    if (m_parent is FBDProgram)
                        Project.SaveNoDeep(((FBDProgram)m_parent).PLC.Project, ((FBDProgram)m_parent).PLC, (m_parent as FBDProgram));
                    else if (m_parent is PLC)
                        Project.SaveNoDeep(((PLC)m_parent).Project, ((PLC)m_parent));
                    else if (m_parent is Project)
                        Project.SaveNoDeep((Project)m_parent, plc);
                }

                this.Cursor = Cursors.Arrow;
            }
        }

        private void UIVariables_KeyPress(object sender, KeyPressEventArgs e)
        {
            
        }

        /// <summary>
        /// Ctrl+C, Ctrl+V and Delete call the menu and button handlers directly with null
        /// arguments. Those handlers do their own selection, null and protection checks, so it does
        /// not matter whether the menu items are enabled.
        /// </summary>
        private void UIVariables_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Control && e.KeyCode == Keys.C)
                m_mnuCopy_Click(null, null);
            if (e.Control && e.KeyCode == Keys.V)
                m_mnuPaste_Click(null, null);
            if (e.KeyCode == Keys.Delete)
                btnDelete_Click(null, null);
        }

		/// <summary>
		/// Builds one row: name, type, R/W, memory type, address and remark, with the Variable
		/// stored in Tag for the other handlers. An insertindex of -1 appends the row, and any
		/// other value inserts it at that position, which lets Modify keep a row in place.
		/// </summary>
		private void AddVariable(Variable v, int insertindex)
		{
			ListViewItem item = new ListViewItem();
			item.Text = v.Name;
			item.Tag = v;
			ListViewItem.ListViewSubItem subitem = new ListViewItem.ListViewSubItem();

            // If the low four type bits are all set (15), the row shows the structure name. Other
            // types show Pin.GetTextType followed by "[Len]" when the VECTORIAL flag is set, so a
            // vector with Len 8 gets "[8]".
            if ((v.Type & (Pin.Types)15) == (Pin.Types)15)
                subitem.Text = v.StructureName;
            else if (v.Type == (Pin.Types.VECTORIAL | (Pin.Types)15))
                subitem.Text = v.StructureName + " Array" + string.Format("[{0}]", v.Len);
            else subitem.Text = Pin.GetTextType(v.Type) + (((v.Type & Pin.Types.VECTORIAL) != 0) ? string.Format("[{0}]", v.Len) : "");

			item.SubItems.Add(subitem);

			subitem = new ListViewItem.ListViewSubItem();
			// Gives "R", "W", "RW", or an empty text when the variable is neither readable nor
			// writeable.
			subitem.Text = (v.Readable) ? "R" : "";
			subitem.Text += (v.Writeable) ? "W" : "";
			item.SubItems.Add(subitem);

			subitem = new ListViewItem.ListViewSubItem();

            // No PLC is resolved for a Project parent, so GetStringMemoryType receives null there.
            PLC plc = null;
            if (m_parent is FBDProgram)
                plc = ((FBDProgram)m_parent).PLC;
            else if (m_parent is PLC)
                plc = (m_parent as PLC);   
         
			subitem.Text = Variable.GetStringMemoryType(v, plc);
			item.SubItems.Add(subitem);

			subitem = new ListViewItem.ListViewSubItem();
            // For a shared variable, Source 0 shows "-". Otherwise the address is followed by the
            // matching PLC's text in parentheses. If no PLC code matches, the cell stays empty.
            if (m_parent is Project)
            {
                if (((SharedMemoryVariable)v).Source == 0)
                    subitem.Text = "-";
                else
                    foreach (PLC p in ((Project)m_parent).PLCs)
                        if (p.Code == ((SharedMemoryVariable)v).Source)
                            subitem.Text = v.Address + " (" + p.ToString() + ")";
            }
            else subitem.Text = v.Address;
            item.SubItems.Add(subitem);

            subitem = new ListViewItem.ListViewSubItem();
            subitem.Text  = v.Remark;
            item.SubItems.Add(subitem);

			// The text colour is indexed by the low four type bits (0–15). Rows for anything that
			// is not a MemoryVariable, such as IO variables, get a light yellow background.
			item.ForeColor = Pin.TypeColors[(int)v.Type&15];
            if (!(v is MemoryVariable))
                item.BackColor = Color.LightYellow;

            if (insertindex == -1)
                lswVariables.Items.Add(item);
            else lswVariables.Items.Insert(insertindex, item);
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Closes the dialog with a Cancel result.
        /// </summary>
        private void btnClose_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;  
        }

        /// <summary>
        /// Creates a variable named "V" with fresh IDs and opens UIModifyVariable on it, together
        /// with the collection it will join. When the dialog returns OK, the variable is saved,
        /// allocated, listed and added to m_variables, but only if Reference is not -1.
        /// </summary>
        private void btnAdd_Click(object sender, System.EventArgs e)
		{
            this.Cursor = Cursors.WaitCursor;

            MemoryVariable v;
            PLC plc = null;
            UIModifyVariable dlg;
            if (m_parent is FBDProgram)
            {
                v = new MemoryVariable();
                v.Name = "V";
                v.UniqueID = ((FBDProgram)m_parent).PLC.GetNewUniqueID();
                v.ID = ((FBDProgram)m_parent).GetNewVariableID();
                plc = ((FBDProgram)m_parent).PLC;
                dlg = new UIModifyVariable(v, ((FBDProgram)m_parent).Variables, plc.Project);
            }
            else if (m_parent is PLC)
            {
                v = new MemoryVariable();
                v.Name = "V";
                v.UniqueID = ((PLC)m_parent).GetNewUniqueID();
                v.ID = ((PLC)m_parent).GetNewVariableID();
                plc = (PLC)m_parent;
                dlg = new UIModifyVariable(v, ((PLC)m_parent).Variables, plc.Project);
            }
            else
            {
                // Under a Project the new variable is a SharedMemoryVariable, and it gets no
                // UniqueID. The PLC looked up here uses its Source before the dialog has run.
                v = new SharedMemoryVariable();
                plc = ((Project)m_parent).GetPLCByCode(((SharedMemoryVariable)v).Source);
                v.Name = "V";
                v.ID = ((Project)m_parent).GetNewVariableID();
                dlg = new UIModifyVariable(v, ((Project)m_parent).SharedVariables.Variables, ((Project)m_parent));
            }

            // Cancelling the dialog discards the new variable. Nothing is saved or added.
            if (dlg.ShowDialog(this)==DialogResult.OK)
            {
                this.Cursor = Cursors.WaitCursor;

                if (m_parent is FBDProgram)
                    Project.SaveNoDeep(((FBDProgram)m_parent).PLC.Project, ((FBDProgram)m_parent).PLC, (m_parent as FBDProgram));
                else if (m_parent is PLC)
                    Project.SaveNoDeep(((PLC)m_parent).Project, ((PLC)m_parent));
                else if (m_parent is Project)
                    Project.SaveNoDeep((Project)m_parent, plc);

                if ((m_parent is FBDProgram) || (m_parent is PLC))
                {
                    plc.Allocate(v);
                    if (v.Reference != -1)
                        AddVariable(v, -1);
                }
                else
                {
                    // Source is read again after the dialog, which may have changed it, so plc is
                    // replaced by the PLC that matches the edited Source before the final save.
                    PLC tplc = null;
                    foreach (PLC p in ((Project)m_parent).PLCs)
                    {
                        if (p.Code == ((SharedMemoryVariable)v).Source)
                            tplc = p;
                    }
                    if (tplc != null)
                    {
                        plc = tplc;
                        tplc.Allocate(v);
                        if (v.Reference != -1)
                            AddVariable(v, -1);
                    }
                }

                if (v.Reference != -1)
                {
                    m_variables.Add(v);

                    if (m_parent is FBDProgram)
                        Project.SaveNoDeep(((FBDProgram)m_parent).PLC.Project, ((FBDProgram)m_parent).PLC, (m_parent as FBDProgram));
                    else if (m_parent is PLC)
                        Project.SaveNoDeep(((PLC)m_parent).Project, ((PLC)m_parent));
                    else if (m_parent is Project)
                        Project.SaveNoDeep((Project)m_parent, plc);
                }
            }

            this.Cursor = Cursors.Arrow;
		}

		/// <summary>
		/// Edits the selected row through the matching dialog. Afterwards it replaces the row at
		/// the same index and lets the PLCs adjust to the change.
		/// </summary>
		private void btnModify_Click(object sender, System.EventArgs e)
		{
			if (lswVariables.SelectedItems.Count>0)
            {
                Variable v = (Variable)lswVariables.SelectedItems[0].Tag;
                if (v is AlarmVariable)
                {
                    // Alarm editing casts the parent to PLC, so it relies on alarms being listed
                    // only under a PLC parent.
                    PLC plc = (PLC)m_parent;
                    UIModifyAlarm dlg = new UIModifyAlarm((AlarmVariable)v);
                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        // The row is removed and rebuilt at the same index so that the list shows
                        // the edited values.
                        int selected = lswVariables.SelectedIndices[0];
                        lswVariables.Items.RemoveAt(selected);
                        AddVariable(v, selected);
                        plc.AdjustChanges(v, true);
                    }
                }
                else if (v is MemoryVariable)
                {
                    MemoryVariable mv = (MemoryVariable)lswVariables.SelectedItems[0].Tag;
                    UIModifyVariable dlg;
                    PLC plc = null;
                    // oldsource stays 0 except for shared variables. It is used to find the PLC
                    // that held the variable before the edit.
                    byte oldsource = 0;
                    if (m_parent is FBDProgram)
                    {
                        plc = ((FBDProgram)m_parent).PLC;
                        dlg = new UIModifyVariable(mv, ((FBDProgram)m_parent).Variables, plc.Project);
                    }
                    else if (m_parent is PLC)
                    {
                        plc = (PLC)m_parent;
                        dlg = new UIModifyVariable(mv, plc.Variables, plc.Project);
                    }
                    else
                    {
                        dlg = new UIModifyVariable(mv, ((Project)m_parent).SharedVariables.Variables, ((Project)m_parent));
                        oldsource = ((SharedMemoryVariable)mv).Source;
                    }

                    // The type and memory type are captured before the dialog, because the dialog
                    // edits mv itself. They are needed to deallocate the old placement afterwards.
                    Pin.Types oldtype = mv.Type;
                    Variable.MemoryTypes oldmemorytype = mv.MemoryType;

                    if (dlg.ShowDialog(this) == DialogResult.OK)
                    {
                        this.Cursor = Cursors.WaitCursor;

                        int selected = lswVariables.SelectedIndices[0];
                        // The row is removed before reallocation. It is added back only if the
                        // variable still has a Reference other than -1, so a variable that cannot
                        // be placed disappears from the list.
                        lswVariables.Items.RemoveAt(selected);

                        if ((m_parent is FBDProgram) || (m_parent is PLC))
                        {
                            // A change of type or memory type frees the old slot, using the old
                            // values, and allocates a new one. Separately, a variable that has no
                            // reference is allocated anyway.
                            if ((oldtype != mv.Type) || (mv.MemoryType != oldmemorytype))
                            {
                                plc.Deallocate(mv, oldmemorytype, oldtype);
                                plc.Allocate(mv);
                            }
                            if (!plc.VariableHasReference(mv))
                                plc.Allocate(mv);
                            if (mv.Reference != -1)
                                AddVariable(mv, selected);
                            plc.AdjustChanges(mv, true);

                            this.Cursor = Cursors.Arrow;
                            return;
                        }
                        else
                        {
                            this.Cursor = Cursors.WaitCursor;

                            // A shared variable is moved from the PLC of its old Source to the PLC
                            // of its new one. If the old PLC is not found, nothing is deallocated
                            // or allocated.
                            PLC plcoldsource = null;
                            PLC plcnewsource = null;
                            foreach (PLC p in ((Project)m_parent).PLCs)
                            {
                                if (p.Code == ((SharedMemoryVariable)mv).Source)
                                    plcnewsource = p;
                                if (p.Code == oldsource)
                                    plcoldsource = p;
                            }
                            if (plcoldsource != null)
                            {
                                plcoldsource.Deallocate(mv, oldtype);
                                if (plcnewsource != null)
                                {
                                    plcnewsource.Allocate(mv);
                                    // If the new PLC cannot place the variable, Source and type
                                    // are set back to their old values and it is allocated again
                                    // in its old PLC.
                                    if (mv.Reference == -1)
                                    {
                                        ((SharedMemoryVariable)mv).Source = plcoldsource.Code;
                                        mv.Type = oldtype;
                                        plcoldsource.Allocate(mv);
                                    }
                                }
                            }
                            if (mv.Reference != -1)
                                AddVariable(mv, selected);

                            // Each project PLC is told about the change with false as the second
                            // argument, whereas the PLC-owned branch passes true.
                            foreach (PLC p in ((Project)m_parent).PLCs)
                                p.AdjustChanges(mv, false);

                            this.Cursor = Cursors.Arrow;
                        }
                    }
                }    
            }
        }

        /// <summary>
        /// Recomputes the menu and button state for the current selection. Copy stays disabled
        /// unless an unprotected row is selected.
        /// </summary>
        private void lswVariables_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The context menu is detached and then attached again before the per-case settings
            // below.
            lswVariables.ContextMenu = null;
            lswVariables.ContextMenu = m_mnu;
            m_mnuDelete.Enabled = (lswVariables.SelectedItems.Count > 0);
            m_mnuCopy.Enabled = false;
            if (lswVariables.SelectedItems.Count>0)
            {
                // A protected variable gets no context menu, and Modify and Delete are disabled.
                if(((Variable)lswVariables.SelectedItems[0].Tag).Protected)
                {
                    lswVariables.ContextMenu = null;
                    btnModify.Enabled = false;
                    btnDelete.Enabled = false;
                }
                else
                {
                    // Alarm rows can be modified and deleted with the buttons but get no context
                    // menu.
                    if (!(lswVariables.SelectedItems[0].Tag is AlarmVariable))
                        lswVariables.ContextMenu = m_mnu;
                    else lswVariables.ContextMenu = null;
                    btnModify.Enabled = true;
                    m_mnuCopy.Enabled = true;
                    btnDelete.Enabled = true;
                }
            }
            else
            {
                // With nothing selected the menu stays available, so Paste can still be used, but
                // Modify and Delete are disabled.
                lswVariables.ContextMenu = m_mnu;
                btnDelete.Enabled = false;
                btnModify.Enabled = false;
            }
        }

        /// <summary>
        /// Opens the edit dialog only for unprotected variables.
        /// </summary>
        private void lswVariables_DoubleClick(object sender, System.EventArgs e)
        {
            if ((lswVariables.SelectedItems.Count > 0) && (!((Variable)lswVariables.SelectedItems[0].Tag).Protected))
                btnModify_Click(null, null);
        }

        /// <summary>
        /// After a Yes to the confirmation, it deletes the selected unprotected variable. The
        /// variable is removed from its owning collection, its memory is freed in its PLC, the row
        /// is removed, program references are cleared, and the affected objects are saved.
        /// </summary>
        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;

            if (lswVariables.SelectedItems.Count>0)
            {
                // The Delete key and the menu item both reach this handler, so protected variables
                // are rejected here as well as by the disabled button.
                if (!((Variable)lswVariables.SelectedItems[0].Tag).Protected)
                {
                    ArrayList variables;
                    MemoryVariable v = (MemoryVariable)lswVariables.SelectedItems[0].Tag;
                    if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEVARIABLE"), v.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        PLC plc = null;
                        if (m_parent is FBDProgram)
                        {
                            plc = ((FBDProgram)m_parent).PLC;
                            variables = ((FBDProgram)m_parent).Variables;
                        }
                        else if (m_parent is PLC)
                        {
                            plc = (PLC)m_parent;
                            variables = ((PLC)m_parent).Variables;
                        }
                        else
                        {
                            variables = ((Project)m_parent).SharedVariables.Variables;
                        }

                        // The owning collection is the program's, the PLC's or the project's
                        // shared list, depending on m_parent.
                        variables.Remove(v);
                        if ((m_parent is FBDProgram) || (m_parent is PLC))
                        {
                            plc.Deallocate(v, v.Type);
                        }
                        else
                        {
                            // The memory of a shared variable is freed in the PLC whose code
                            // equals its Source. If there is none, plc stays null for the save
                            // below.
                            PLC pvsource = null;
                            foreach (PLC p in ((Project)m_parent).PLCs)
                            {
                                if (p.Code == ((SharedMemoryVariable)v).Source)
                                    pvsource = p;
                            }
                            if (pvsource != null)
                            {
                                plc = pvsource;
                                pvsource.Deallocate(v, v.Type);
                            }
                        }
                        lswVariables.Items.RemoveAt(lswVariables.SelectedIndices[0]);

                        // An FBDProgram parent saves the program, then the project. A Project
                        // clears shared references, then saves. A PLC clears references, then
                        // saves both the PLC and the project.
                        if (m_parent is FBDProgram)
                        {
                            plc.RemoveVariableProgramReference(v, m_parent as Program);
                            ((FBDProgram)m_parent).Save();
                            Project.SaveNoDeep(plc.Project, plc);
                        }
                        else if (m_parent is Project)
                        {
                            (m_parent as Project).RemoveSharedVariableProgramReference(v);
                            Project.SaveNoDeep(m_parent as Project, plc);
                        }
                        else
                        {
                            plc.RemoveVariableProgramReference(v);
                            plc.Save();
                            Project.SaveNoDeep(plc.Project, plc);
                        }

                    }
                }
            }

            this.Cursor = Cursors.Arrow;
        }
	}
}
