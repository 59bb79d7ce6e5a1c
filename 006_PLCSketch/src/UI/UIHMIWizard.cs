/*
 * Runs a four-page modal wizard that collects how an SCADA/HMI data structure should be built for
 * a project, then starts the generation. The State property is the one place that configures each
 * page: it shows or hides the type and organization panels, sets the title and description texts
 * and enables the navigation buttons. Next copies the current page's radio button choices into the
 * shared HMI object before moving on. The target type is recorded when leaving the type page, and
 * generation runs when leaving the organization page. Close reports OK only from the last page and
 * Cancel from any other.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

namespace	PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIHMIWizard.
	/// </summary>
	public class UIHMIWizard : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Label lblDescription;
		private RalroVio.Controls.exButton btnNext;
		private RalroVio.Controls.exButton btnPrevious;
		private RalroVio.Controls.exButton btnClose;
		private System.Windows.Forms.Label lblTitle;

		/// <summary>
		/// Values run from 1 to 4 in page order, so the ++ and -- applied to State move exactly one
		/// page.
		/// </summary>
		private enum	States	{WELCOME=1,INSERT_HMITYPE, INSERT_ORGANIZATION, GENERATION_COMPLETE}
		private	const int MAX_STATES=4;
		
		private	States	m_state;
		private Project m_project;
		private HMI m_hmi;

		private RalroVio.Controls.TitleBar panBottom;
		private System.Windows.Forms.RadioButton rdbOPCServer;
		private System.Windows.Forms.RadioButton rdbMobileExplorer;
		private System.Windows.Forms.Panel panHMIType;
		private System.Windows.Forms.Panel panHMIOrganization;
		private System.Windows.Forms.RadioButton radioButton4;
		private System.Windows.Forms.RadioButton radioButton6;
		private System.Windows.Forms.RadioButton rdbSysCNET;
		private System.Windows.Forms.RadioButton rdbDisplay;
		private System.Windows.Forms.RadioButton rdbPLCOrganization;
		private System.Windows.Forms.RadioButton rdbFunctionOrganization;

		/// <summary>
		/// The setter touches the controls, so it must run after InitializeComponent. A value
		/// outside the four cases, such as 0, matches no case and leaves the page unchanged.
		/// </summary>
		private States State
		{
			get	{return this.m_state;}
			set
			{
				this.m_state=value;
				switch(this.m_state)
				{
					case States.WELCOME:
						this.lblDescription.Visible=true;
						this.lblTitle.Text="Generazione automatica database SCADA/HMI";
						lblDescription.Text="Questo wizard permetterà di generare in modo automatico una struttura dati gerarchica per l'utilizzo dei software o nei dispositivi di supervisione";
						this.btnNext.Enabled=true;
						this.panHMIType.Visible=false;
						this.panHMIOrganization.Visible=false;
						// Previous is disabled only on this page, which keeps btnPrevious_Click
						// from stepping below the first page.
						this.btnPrevious.Enabled=false;
						this.btnClose.Caption="Chiudi";
						this.btnClose.Enabled=true;
						Invalidate();
						break;
					case States.INSERT_HMITYPE:
						lblDescription.Visible=true;
						this.lblTitle.Text="Tipo di software/dispositivo SCADA/HMI";
						lblDescription.Text="Scegliere la tipologia di software o di dispositivo per il quale si vuole generare la struttura dati";
						this.btnNext.Enabled=true;
						panHMIType.Visible=true;
						panHMIOrganization.Visible=false;
						btnPrevious.Enabled=true;
						this.btnClose.Caption="Chiudi";
						this.btnClose.Enabled=true;
						break;
					case States.INSERT_ORGANIZATION:
						lblDescription.Visible=true;
						this.lblTitle.Text="Organizzazione gerarchica";
						lblDescription.Text="Scegliere il tipo di struttura gerarchica del database da esportare.\nL'organizzazione gerarchica è la modalità con cui i singoli punti saranno raggruppati in gruppi e sottogruppi.";
						this.btnNext.Enabled=true;
						this.panHMIType.Visible=false;
						panHMIOrganization.Visible=true;
						this.btnPrevious.Enabled=true;
						this.btnClose.Caption="Chiudi";
						this.btnClose.Enabled=true;
						break;
					case States.GENERATION_COMPLETE:
						lblDescription.Visible=true;
						this.lblTitle.Text="La generazione è stata completata";
						lblDescription.Text="Ricordare sempre di effettuare l'esportazione di questo database o la sua sincronizzazione \nverso il software o il dispositivo di supervisione.";
						// Next is disabled here. Going back to the organization page and pressing
						// Next again runs generation once more.
						this.btnNext.Enabled=false;
						this.panHMIType.Visible=false;
						this.panHMIOrganization.Visible=false;
						this.btnPrevious.Enabled=true;
						// The caption changes because btnClose_Click now returns OK instead of
						// Cancel.
						this.btnClose.Caption="Fine";
						this.btnClose.Enabled=true;
						break;
				}
			}
		}

		#region	Code
		public	UIHMIWizard(ref HMI HMI,Project project)
		{
			//
			// Necessario per il supporto della finestra Progettazione
			//
			InitializeComponent();

			this.m_project = project;
			this.m_hmi=HMI;
			// Assigning through the property rather than the field is what sets up the welcome
			// page.
			this.State=States.WELCOME;
		}
		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIHMIWizard));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.lblTitle = new System.Windows.Forms.Label();
			this.lblDescription = new System.Windows.Forms.Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.btnPrevious = new RalroVio.Controls.exButton();
			this.btnNext = new RalroVio.Controls.exButton();
			this.panHMIType = new System.Windows.Forms.Panel();
			this.rdbSysCNET = new System.Windows.Forms.RadioButton();
			this.rdbDisplay = new System.Windows.Forms.RadioButton();
			this.rdbMobileExplorer = new System.Windows.Forms.RadioButton();
			this.rdbOPCServer = new System.Windows.Forms.RadioButton();
			this.panHMIOrganization = new System.Windows.Forms.Panel();
			this.rdbPLCOrganization = new System.Windows.Forms.RadioButton();
			this.radioButton4 = new System.Windows.Forms.RadioButton();
			this.rdbFunctionOrganization = new System.Windows.Forms.RadioButton();
			this.radioButton6 = new System.Windows.Forms.RadioButton();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.panBottom.SuspendLayout();
			this.panHMIType.SuspendLayout();
			this.panHMIOrganization.SuspendLayout();
			this.SuspendLayout();
			// 
			// pictureBox1
			// 
			this.pictureBox1.BackColor = System.Drawing.SystemColors.InactiveCaption;
			resources.ApplyResources(this.pictureBox1, "pictureBox1");
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.TabStop = false;
			// 
			// lblTitle
			// 
			resources.ApplyResources(this.lblTitle, "lblTitle");
			this.lblTitle.Name = "lblTitle";
			// 
			// lblDescription
			// 
			resources.ApplyResources(this.lblDescription, "lblDescription");
			this.lblDescription.Name = "lblDescription";
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnClose);
			this.panBottom.Controls.Add(this.btnPrevious);
			this.panBottom.Controls.Add(this.btnNext);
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
			this.btnClose.BackColor = System.Drawing.Color.Red;
			this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb( ((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))) );
			this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb( ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))) );
			this.btnClose.Caption = "Chiudi";
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnClose.ForeColor = System.Drawing.Color.White;
			this.btnClose.Image = null;
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 9;
			this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// btnPrevious
			// 
			this.btnPrevious.BackColor = System.Drawing.Color.Red;
			this.btnPrevious.ButtonBorderColor = System.Drawing.Color.FromArgb( ((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))) );
			this.btnPrevious.ButtonEndColor = System.Drawing.Color.FromArgb( ((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))) );
			this.btnPrevious.ButtonStartColor = System.Drawing.Color.FromArgb( ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))) );
			this.btnPrevious.Caption = "<<Indietro";
			this.btnPrevious.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnPrevious.DialogResult = System.Windows.Forms.DialogResult.None;
			resources.ApplyResources(this.btnPrevious, "btnPrevious");
			this.btnPrevious.ForeColor = System.Drawing.Color.White;
			this.btnPrevious.Image = null;
			this.btnPrevious.Name = "btnPrevious";
			this.btnPrevious.Radius = 9;
			this.btnPrevious.TrasparentColor = System.Drawing.Color.Purple;
			this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
			// 
			// btnNext
			// 
			this.btnNext.BackColor = System.Drawing.Color.Red;
			this.btnNext.ButtonBorderColor = System.Drawing.Color.FromArgb( ((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))) );
			this.btnNext.ButtonEndColor = System.Drawing.Color.FromArgb( ((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))) );
			this.btnNext.ButtonStartColor = System.Drawing.Color.FromArgb( ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))) );
			this.btnNext.Caption = "Avanti>>";
			this.btnNext.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnNext.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnNext.ForeColor = System.Drawing.Color.White;
			this.btnNext.Image = null;
			resources.ApplyResources(this.btnNext, "btnNext");
			this.btnNext.Name = "btnNext";
			this.btnNext.Radius = 9;
			this.btnNext.TrasparentColor = System.Drawing.Color.Purple;
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// panHMIType
			// 
			this.panHMIType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panHMIType.Controls.Add(this.rdbSysCNET);
			this.panHMIType.Controls.Add(this.rdbDisplay);
			this.panHMIType.Controls.Add(this.rdbMobileExplorer);
			this.panHMIType.Controls.Add(this.rdbOPCServer);
			resources.ApplyResources(this.panHMIType, "panHMIType");
			this.panHMIType.Name = "panHMIType";
			// 
			// rdbSysCNET
			// 
			resources.ApplyResources(this.rdbSysCNET, "rdbSysCNET");
			this.rdbSysCNET.Name = "rdbSysCNET";
			// 
			// rdbDisplay
			// 
			resources.ApplyResources(this.rdbDisplay, "rdbDisplay");
			this.rdbDisplay.Name = "rdbDisplay";
			// 
			// rdbMobileExplorer
			// 
			resources.ApplyResources(this.rdbMobileExplorer, "rdbMobileExplorer");
			this.rdbMobileExplorer.Name = "rdbMobileExplorer";
			// 
			// rdbOPCServer
			// 
			this.rdbOPCServer.Checked = true;
			resources.ApplyResources(this.rdbOPCServer, "rdbOPCServer");
			this.rdbOPCServer.Name = "rdbOPCServer";
			this.rdbOPCServer.TabStop = true;
			// 
			// panHMIOrganization
			// 
			this.panHMIOrganization.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panHMIOrganization.Controls.Add(this.rdbPLCOrganization);
			this.panHMIOrganization.Controls.Add(this.radioButton4);
			this.panHMIOrganization.Controls.Add(this.rdbFunctionOrganization);
			resources.ApplyResources(this.panHMIOrganization, "panHMIOrganization");
			this.panHMIOrganization.Name = "panHMIOrganization";
			// 
			// rdbPLCOrganization
			// 
			this.rdbPLCOrganization.Checked = true;
			resources.ApplyResources(this.rdbPLCOrganization, "rdbPLCOrganization");
			this.rdbPLCOrganization.Name = "rdbPLCOrganization";
			this.rdbPLCOrganization.TabStop = true;
			// 
			// radioButton4
			// 
			resources.ApplyResources(this.radioButton4, "radioButton4");
			this.radioButton4.Name = "radioButton4";
			// 
			// rdbFunctionOrganization
			// 
			resources.ApplyResources(this.rdbFunctionOrganization, "rdbFunctionOrganization");
			this.rdbFunctionOrganization.Name = "rdbFunctionOrganization";
			// 
			// radioButton6
			// 
			resources.ApplyResources(this.radioButton6, "radioButton6");
			this.radioButton6.Name = "radioButton6";
			// 
			// UIHMIWizard
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.panHMIType);
			this.Controls.Add(this.panHMIOrganization);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.pictureBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "UIHMIWizard";
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.panBottom.ResumeLayout(false);
			this.panHMIType.ResumeLayout(false);
			this.panHMIOrganization.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	
		private void btnNext_Click(object sender, System.EventArgs e)
		{
			// Each click handles at most one page. Both checks read State before the increment at
			// the end, and the two pages cannot match at the same time.
			if(State==States.INSERT_HMITYPE)
			{
				//------------------------------------------CalvoRix.NET
				if(this.rdbSysCNET.Checked==true)
				{
					// Choosing the target type preselects a matching grouping for the next page,
					// which the user can still change: PLC for CalvoRix.NET and OPC, function for
					// Mobile Explorer and Display.
					this.rdbPLCOrganization.Checked=true;
					if(App.SysCNETInstalled==true)
					{
						DirectoryInfo	dInfo=new DirectoryInfo(App.SysCNETFolder);
					}
					else
					{//CalvoRix.NET non è installato
						this.m_hmi.ExportType=HMI.ExportTypes.CALVORIX_NET5;
						// The file name is the project name plus an extension: a project named
						// Plant gives Plant.tlt. The branches below use the same pattern with .opc
						// or .dis.
						this.m_hmi.ExportFileName=this.m_project.Name+".tlt";
						// This is cleared first, so cancelling the dialog leaves it empty rather
						// than holding a path from an earlier pass.
						this.m_hmi.ExportFileName1="";

						OpenFileDialog	dlg=new OpenFileDialog();
						dlg.Filter="CalvoRix.NET System File (*.scx)|*.scx";
						dlg.Title="CalvoRix.NET";
						dlg.DefaultExt=".sys";

						if(dlg.ShowDialog(this)==DialogResult.OK)
						{
							this.m_hmi.ExportFileName1=dlg.FileName;
						}
					}
				}
				else if(this.rdbOPCServer.Checked==true)
				{//OPC database
					this.rdbPLCOrganization.Checked=true;
					this.m_hmi.ExportType=HMI.ExportTypes.OPC_DATABASE;
					this.m_hmi.ExportFileName=this.m_project.Name+".opc";
				}
				else if(this.rdbMobileExplorer.Checked==true)
				{//Mobile Explorer
					this.rdbFunctionOrganization.Checked=true;
					this.m_hmi.ExportType=HMI.ExportTypes.MOBILE_EXPLORER;
					this.m_hmi.ExportFileName=this.m_project.Name+".opc";
				}
				else if(this.rdbDisplay.Checked==true)
				{//Display
					this.rdbFunctionOrganization.Checked=true;
					this.m_hmi.ExportType=HMI.ExportTypes.DISPLAY;
					this.m_hmi.ExportFileName=this.m_project.Name+".dis";
				}
			}
			// ExportType was set by the type branch on an earlier click, and GenerateHMIbyFunction
			// receives it as an argument.
			if(State==States.INSERT_ORGANIZATION)
			{
				if(this.rdbPLCOrganization.Checked==true)
				{
					this.m_hmi.Organization=HMI.Organizations.PLC;
				}
				else if(this.rdbFunctionOrganization.Checked==true)
				{
					this.m_hmi.Organization=HMI.Organizations.FUNCTION;
				}
				else
				{
					// Any other checked button in the panel, or none at all, falls back to PLC
					// grouping.
					this.m_hmi.Organization=HMI.Organizations.PLC;
				}
				if(m_hmi.Organization==HMI.Organizations.PLC)
				{
					m_project.GenerateHMIbyPLC(ref m_hmi);
				}
				else if(m_hmi.Organization==HMI.Organizations.FUNCTION)
				{
					m_project.GenerateHMIbyFunction(ref m_hmi,m_hmi.ExportType,true);
				}
			}
			if(this.State<States.GENERATION_COMPLETE)
				this.State++;
		}

		private void btnPrevious_Click(object sender, System.EventArgs e)
		{
			if(this.State>0)
				this.State--;
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult on a form shown with ShowDialog closes it. The caller sees OK
			// only when the form is closed from the completion page.
			if(m_state!=States.GENERATION_COMPLETE)
			{
				this.DialogResult=DialogResult.Cancel;
			}
			else
			{
				this.DialogResult=DialogResult.OK;
			}
			
		}
		#endregion
	}
}
