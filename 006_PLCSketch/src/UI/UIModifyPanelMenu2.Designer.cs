namespace PLCSketch.UI
{
  partial class UIModifyPanelMenu2 {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIModifyPanelMenu2));
      this.trw = new PLCSketch.Controls.TreeViewExtended();
      this.lblUIModifyHMITree2 = new System.Windows.Forms.Label();
      this.panBottom = new RalroVio.Controls.TitleBar();
      this.btnOK = new RalroVio.Controls.exButton();
      this.btnCancel = new RalroVio.Controls.exButton();
      this.iml = new System.Windows.Forms.ImageList( this.components );
      this.m_mnu = new System.Windows.Forms.ContextMenu();
      this.imlMenu = new System.Windows.Forms.ImageList( this.components );
      this.tmrdrag = new System.Windows.Forms.Timer( this.components );
      this.imlNodeExt = new System.Windows.Forms.ImageList( this.components );
      this.tlb = new System.Windows.Forms.ToolStrip();
      this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
      this.btnAllMenu = new System.Windows.Forms.ToolStripButton();
      this.btnDefault = new System.Windows.Forms.ToolStripButton();
      this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
      this.btnDownload = new System.Windows.Forms.ToolStripButton();
      this.btnExport = new System.Windows.Forms.ToolStripButton();
      this.splitter = new System.Windows.Forms.Splitter();
      this.panProperties = new System.Windows.Forms.Panel();
      this.tltProperties = new RalroVio.Controls.TitleBar();
      this.splitter1 = new System.Windows.Forms.Splitter();
      this.panel1 = new System.Windows.Forms.Panel();
      this.trwDatabase = new PLCSketch.Controls.TreeViewExtended();
      this.titleBar1 = new RalroVio.Controls.TitleBar();
      this.help = new System.Windows.Forms.HelpProvider();
      this.panBottom.SuspendLayout();
      this.tlb.SuspendLayout();
      this.panProperties.SuspendLayout();
      this.panel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // trw
      // 
      this.trw.AllowDrop = true;
      this.trw.CheckBoxes = true;
      resources.ApplyResources(this.trw, "trw");
      this.trw.HideSelection = false;
      this.trw.ImageList = this.iml;
      this.trw.ItemHeight = 32;
      this.trw.Name = "trw";
      this.trw.PathSeparator = ".";
      // 
      // lblUIModifyHMITree2
      // 
      resources.ApplyResources(this.lblUIModifyHMITree2, "lblUIModifyHMITree2");
      this.lblUIModifyHMITree2.Name = "lblUIModifyHMITree2";
      // 
      // panBottom
      // 
      this.panBottom.Angle = 45F;
      this.panBottom.Border = true;
      this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
      this.panBottom.Controls.Add(this.btnOK);
      this.panBottom.Controls.Add(this.btnCancel);
      resources.ApplyResources(this.panBottom, "panBottom");
      this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
      this.panBottom.ForeColor = System.Drawing.Color.White;
      this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
      this.panBottom.Name = "panBottom";
      this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
      this.panBottom.Title = null;
      this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
      // 
      // btnOK
      // 
      resources.ApplyResources(this.btnOK, "btnOK");
      this.btnOK.BackColor = System.Drawing.SystemColors.Control;
      this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnOK.Caption = "Ok";
      this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.btnOK.ForeColor = System.Drawing.Color.White;
      this.btnOK.Image = null;
      this.btnOK.Name = "btnOK";
      this.btnOK.Radius = 9;
      this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      // 
      // btnCancel
      // 
      resources.ApplyResources(this.btnCancel, "btnCancel");
      this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
      this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnCancel.Caption = "Annulla";
      this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnCancel.ForeColor = System.Drawing.Color.White;
      this.btnCancel.Image = null;
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Radius = 8;
      this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      // 
      // iml
      // 
      this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
      this.iml.TransparentColor = System.Drawing.Color.Purple;
      this.iml.Images.SetKeyName( 0, "" );
      this.iml.Images.SetKeyName( 1, "" );
      this.iml.Images.SetKeyName( 2, "" );
      this.iml.Images.SetKeyName( 3, "" );
      this.iml.Images.SetKeyName( 4, "" );
      this.iml.Images.SetKeyName( 5, "" );
      this.iml.Images.SetKeyName( 6, "" );
      this.iml.Images.SetKeyName( 7, "" );
      this.iml.Images.SetKeyName( 8, "" );
      this.iml.Images.SetKeyName( 9, "" );
      // 
      // imlMenu
      // 
      this.imlMenu.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlMenu.ImageStream")));
      this.imlMenu.TransparentColor = System.Drawing.Color.Purple;
      this.imlMenu.Images.SetKeyName( 0, "" );
      this.imlMenu.Images.SetKeyName( 1, "" );
      // 
      // imlNodeExt
      // 
      this.imlNodeExt.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlNodeExt.ImageStream")));
      this.imlNodeExt.TransparentColor = System.Drawing.Color.Purple;
      this.imlNodeExt.Images.SetKeyName( 0, "unchecked.bmp" );
      this.imlNodeExt.Images.SetKeyName( 1, "EXPORT.bmp" );
      this.imlNodeExt.Images.SetKeyName( 2, "connect.bmp" );
      // 
      // tlb
      // 
      this.tlb.Items.AddRange( new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.btnAllMenu,
            this.btnDefault,
            this.toolStripSeparator1,
            this.btnDownload,
            this.btnExport} );
      resources.ApplyResources(this.tlb, "tlb");
      this.tlb.Name = "tlb";
      // 
      // toolStripButton1
      // 
      this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.toolStripButton1.Image = global::PLCSketch.Properties.Resources.croce2;
      resources.ApplyResources(this.toolStripButton1, "toolStripButton1");
      this.toolStripButton1.Name = "toolStripButton1";
      this.toolStripButton1.Click += new System.EventHandler(this.toolStripButton1_Click);
      // 
      // btnAllMenu
      // 
      this.btnAllMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.btnAllMenu.Image = global::PLCSketch.Properties.Resources.Allmenu3;
      resources.ApplyResources(this.btnAllMenu, "btnAllMenu");
      this.btnAllMenu.Name = "btnAllMenu";
      this.btnAllMenu.Click += new System.EventHandler(this.btnAllMenu_Click);
      // 
      // btnDefault
      // 
      this.btnDefault.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      resources.ApplyResources(this.btnDefault, "btnDefault");
      this.btnDefault.Name = "btnDefault";
      this.btnDefault.Click += new System.EventHandler(this.btnDefault_Click);
      // 
      // toolStripSeparator1
      // 
      this.toolStripSeparator1.Name = "toolStripSeparator1";
      resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
      // 
      // btnDownload
      // 
      this.btnDownload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      resources.ApplyResources(this.btnDownload, "btnDownload");
      this.btnDownload.Name = "btnDownload";
      // 
      // btnExport
      // 
      this.btnExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      resources.ApplyResources(this.btnExport, "btnExport");
      this.btnExport.Name = "btnExport";
      // 
      // splitter
      // 
      this.splitter.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      resources.ApplyResources(this.splitter, "splitter");
      this.splitter.Name = "splitter";
      this.splitter.TabStop = false;
      // 
      // panProperties
      // 
      this.panProperties.Controls.Add(this.tltProperties);
      resources.ApplyResources(this.panProperties, "panProperties");
      this.panProperties.Name = "panProperties";
      // 
      // tltProperties
      // 
      this.tltProperties.Angle = 45F;
      this.tltProperties.Border = true;
      this.tltProperties.BorderColor = System.Drawing.Color.Empty;
      resources.ApplyResources(this.tltProperties, "tltProperties");
      this.tltProperties.EndColor = System.Drawing.Color.LightBlue;
      this.tltProperties.ForeColor = System.Drawing.Color.White;
      this.tltProperties.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
      this.tltProperties.Name = "tltProperties";
      this.tltProperties.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.tltProperties.Title = "Proprietà Pannello Operatore";
      this.tltProperties.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
      // 
      // splitter1
      // 
      resources.ApplyResources(this.splitter1, "splitter1");
      this.splitter1.Name = "splitter1";
      this.splitter1.TabStop = false;
      // 
      // panel1
      // 
      this.panel1.Controls.Add(this.trwDatabase);
      this.panel1.Controls.Add(this.titleBar1);
      resources.ApplyResources(this.panel1, "panel1");
      this.panel1.Name = "panel1";
      // 
      // trwDatabase
      // 
      resources.ApplyResources(this.trwDatabase, "trwDatabase");
      this.trwDatabase.ImageList = this.iml;
      this.trwDatabase.Name = "trwDatabase";
      // 
      // titleBar1
      // 
      this.titleBar1.Angle = 45F;
      this.titleBar1.Border = true;
      this.titleBar1.BorderColor = System.Drawing.Color.Empty;
      resources.ApplyResources(this.titleBar1, "titleBar1");
      this.titleBar1.EndColor = System.Drawing.Color.LightBlue;
      this.titleBar1.ForeColor = System.Drawing.Color.White;
      this.titleBar1.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
      this.titleBar1.Name = "titleBar1";
      this.titleBar1.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.titleBar1.Title = "Punti Pannello Operatore";
      this.titleBar1.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
      // 
      // help
      // 
      resources.ApplyResources(this.help, "help");
      // 
      // UIModifyPanelMenu2
      // 
      resources.ApplyResources(this, "$this");
      this.BackColor = System.Drawing.SystemColors.Window;
      this.Controls.Add(this.panel1);
      this.Controls.Add(this.splitter1);
      this.Controls.Add(this.lblUIModifyHMITree2);
      this.Controls.Add(this.panProperties);
      this.Controls.Add(this.splitter);
      this.Controls.Add(this.trw);
      this.Controls.Add(this.tlb);
      this.Controls.Add(this.panBottom);
      this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
      this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "UIModifyPanelMenu2";
      this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
      this.panBottom.ResumeLayout( false );
      this.tlb.ResumeLayout( false );
      this.tlb.PerformLayout();
      this.panProperties.ResumeLayout( false );
      this.panel1.ResumeLayout( false );
      this.ResumeLayout( false );
      this.PerformLayout();
    }

    #endregion

    private bool DragFromDB;
    private bool LayoutSuspended;
    private System.Windows.Forms.Splitter splitter;
    private System.Windows.Forms.Panel panProperties;
    private RalroVio.Controls.TitleBar tltProperties;
    private PLCSketch.Controls.PropertiesEditor UIProperties;
    private bool m_pathshow;
    private System.Windows.Forms.ToolStripButton btnDefault;
    private System.Windows.Forms.Splitter splitter1;
    private System.Windows.Forms.Panel panel1;
    private PLCSketch.Controls.TreeViewExtended trwDatabase;
    private RalroVio.Controls.TitleBar titleBar1;
    private RalroVio.Controls.GraphicMenuItem m_mnuProperties;
    private RalroVio.Controls.GraphicMenuItem m_mnuAddVariablesNode;
    private RalroVio.Controls.GraphicMenuItem m_mnuAddClockNode;
    private RalroVio.Controls.GraphicMenuItem m_mnuAddGroupNode;
    private RalroVio.Controls.GraphicMenuItem m_mnuCopy;
    private RalroVio.Controls.GraphicMenuItem m_mnuPaste;
    private RalroVio.Controls.GraphicMenuItem m_mnuSetDefaultNode;
    private RalroVio.Controls.GraphicMenuItem m_mnuDelete;
    private BaseNode m_copynode;
    private Project m_project;
    private System.Windows.Forms.ToolStrip tlb;
    private System.Windows.Forms.ToolStripButton btnDownload;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
    private System.Windows.Forms.ToolStripButton btnExport;
    private bool m_mousedown;
    private System.Drawing.Color m_backColor;
    private System.Drawing.Color m_charColor;
    private System.Drawing.Color m_textcolor;
    private int mcharacters=20;
    private System.Windows.Forms.ToolStripButton toolStripButton1;
    private System.Windows.Forms.ToolStripButton btnAllMenu;
    private System.Windows.Forms.Timer tmrdrag;
    public OperatorPanel Panel;
    private bool m_contextmenu;
    private System.Windows.Forms.Label lblUIModifyHMITree2;
    private RalroVio.Controls.TitleBar panBottom;
    protected RalroVio.Controls.exButton btnOK;
    protected RalroVio.Controls.exButton btnCancel;
    private System.Windows.Forms.ImageList iml;
    private PLCSketch.Controls.TreeViewExtended trw;
    private System.Windows.Forms.ImageList imlMenu;
    private System.Windows.Forms.ContextMenu m_mnu;
    private System.Windows.Forms.ImageList imlNodeExt;
    private System.Windows.Forms.HelpProvider help;
    private GroupNode m_backupnode;
  }
}
