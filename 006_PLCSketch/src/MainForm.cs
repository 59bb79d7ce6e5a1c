/*
 * Sets up the editor's main window: the constructor builds the form, picks an OS branch, and wires
 * the event handlers for the explorer trees, I/O and watch lists, debug graph, splitters, and form
 * lifetime. The constructor's order matters: the splash starts and the designer controls are
 * created before any of them are touched, and the shared `App` helpers receive the output,
 * activity, tab and progress controls before the first action text is set. Four nearly identical
 * blocks each embed a hidden borderless inline-edit text box inside a list view. Four methods fill
 * `lswOtherDiagnostic` with a fixed set of label rows, one set per layout. A mouse-move handler
 * nudges two host panels while a splitter is dragged on the Vista branch.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Threading;
using System.Windows.Documents;
using System.ServiceModel;
using System.ServiceModel.Channels;

using RalroVio.Controls;
using PLCSketch.UI;
using PLCSketch;
using DataLoggers;
using LorleLor;
using SelriVo.Designer;

namespace PLCSketch
{
	public partial class MainForm : Form
	{
		/// <summary>
		/// These three timestamps start at DateTime.MinValue and keep that value until other code
		/// assigns them.
		/// </summary>
		DateTime m_currentdate = DateTime.MinValue;
		DateTime m_rundatetime = DateTime.MinValue;
		DateTime m_stopdatetime = DateTime.MinValue;
		/// <summary>
		/// One flag per slot, 128 local and 128 remote, all false at construction; slot indexes 0
		/// to 127 are in range.
		/// </summary>
		bool[] SlotStatus = new bool[128];
		bool[] RemoteSlotStatus = new bool[128];
		/// <summary>
		/// A lock object private to this form instance.
		/// </summary>
		private object m_UpdateSyncro = new object();

		/// <summary>
		/// Order matters here: the splash starts before InitializeComponent, and every
		/// designer-created control used below (menus, trees, list views, splitters) exists only
		/// after that call.
		/// </summary>
		public MainForm()
		{
			// A static event on EditorHelper, so this handler runs for messages raised anywhere in
			// that helper, not only from controls owned by this form.
			SelriVo.Designer.EditorHelper.IWantAddMessage += new EventHandler<SelriVo.Designer.EditorHelper.MessageEventHandler>(EditorHelper_IWantAddMessage);
			// Names the UI thread that builds the form, so it can be recognized in debuggers and
			// thread listings.
			Thread.CurrentThread.Name = "FORM_THREAD";

			StartSplash();

			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();

			// mnuMain comes from InitializeComponent, so it can only be attached as the form's
			// menu after that call.
			this.Menu = this.mnuMain;

			
			m_blackdebuglist = new List<PLC>();
			
			// Major version 6 covers Vista and every later 6.x release, and also newer Windows
			// versions that report 6.2 to applications without a compatibility manifest. All of
			// these take the Vista path (not Linux, whose kernel version is read here).
			if( Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version.Major == 6 ) {
				m_os = OSs.VISTA;
			} else {
				m_os = OSs.OTHERS;
			}
			

			// The extra MouseMove hooks are added on the Vista branch only; the handler checks
			// m_os again, so it also does nothing if attached on another branch.
			if( m_os == OSs.VISTA ) {
				// One handler serves both the right-hand splitter and the center splitter.
				this.splitterDX.MouseMove += new MouseEventHandler(splitterDX_MouseMove);
				this.splitterCenter.MouseMove += new MouseEventHandler(splitterDX_MouseMove);
			}

			// Both slot clicks and blank-area clicks on the debug PLC graph use the same delegate
			// type, ClickOnSlotDelegate.
			this.plcGraphDebug.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(PlcGraphDebug_ClickOnSlot);
			this.plcGraphDebug.ClickOnBlank += new GraphPlc.ClickOnSlotDelegate(PlcGraphDebug_ClickOnBlank);

			PropertyWatches = new ArrayList();
			ChartWatches = new ArrayList();

			easteregg = "";

			// A plain object with no state, used as a lock for debug work.
			DebugSemaphore = new object();
			m_EUShow = false;
			m_copyhmi = null;

			m_parser = new LorleLor.Math.DoubleParser();
			//definire la variabile Me per poter utilizzare le funzioni che usano operatori logici
			m_parser.AddVariable("Me",0.0);

			// Blocks and the four I/O kinds each start in their own empty list.
			m_debugblocks = new ArrayList();
			m_ADCs = new ArrayList();
			m_DACs = new ArrayList();
			m_DIs = new ArrayList();
			m_DOs = new ArrayList();
			
			// The main, project, library and I/O menus are built here, before any tree MouseDown
			// handler that might show one can fire.
			this.CreateMainMenu();
			this.CreateProjectMenu();
			this.CreateLibraryMenu();
			this.CreateIOsMenu();

			this.trwExplorer.MouseDown += new MouseEventHandler(trwExplorer_MouseDown);
			this.trwTele.MouseDown += new MouseEventHandler(trwTele_MouseDown);
			this.trwLibrary.MouseDown += new MouseEventHandler(trwLibrary_MouseDown);
			this.trwExplorer.DoubleClick += new EventHandler(trwExplorer_DoubleClick);
			this.trwExplorer.AfterSelect += new TreeViewEventHandler(trwExplorer_AfterSelect);
			this.lswActivities.SmallImageList = imlActivities;
			this.lswOtherDiagnostic.MouseDoubleClick += new MouseEventHandler(lswOtherDiagnostic_MouseDoubleClick);
			// Fills the height left over after the bottom panel, the toolbar and one pixel; for
			// example, a 700-pixel client area with a 150-pixel bottom panel and a 28-pixel
			// toolbar gives 700 - 150 - 1 - 28 = 521.
			panLeft.Height = ClientRectangle.Height - panBottom.Height -1 - tlb.Height;

			// The zoom box is created in code and placed 196 pixels from the left edge of the
			// program toolbar, so it sits beside the buttons already there.
			m_cmbZoom = new ComboBox();
			m_cmbZoom.Location = new Point(196,0);
			m_cmbZoom.Width = 55;
			m_cmbZoom.Text = "100%";
			m_cmbZoom.DropDownStyle = ComboBoxStyle.DropDownList;
			// Fifteen fixed zoom levels from 10% to 500%; because the style is DropDownList, the
			// user can only pick one of these, not type a value.
			m_cmbZoom.Items.AddRange(new string[]{"10%","20%","50%","75%","90%","100%","110%","120%","150%","175%","200%","220%","300%","400%","500%"});
			m_cmbZoom.SelectedIndexChanged += new EventHandler(m_cmbZoom_SelectedIndexChanged);
			tlbProgram.Controls.Add(m_cmbZoom);
						
			// An inline editor for the DAC list: a borderless text box placed inside the list
			// view, kept hidden until the list's click handler needs it, with separate Enter and
			// Esc handlers and a shared lost-focus handler.
			txtDACModifier = new ExTextBox();
			txtDACModifier.TextAlign = HorizontalAlignment.Left;
			txtDACModifier.BorderStyle = BorderStyle.None;
			txtDACModifier.Enter += new EventHandler(txtDACModifier_Enter);
			txtDACModifier.EnterPress += new ExTextBox.EnterPressDelegate(txtDACModifier_EnterPress);
			txtDACModifier.EscPress += new ExTextBox.EscPressDelegate(txtDACModifier_EscPress);
			txtDACModifier.LostFocus += new EventHandler(Modifier_LostFocus);
			lswDACs.Controls.Add(txtDACModifier);
			this.lswDACs.ColumnClick += new ColumnClickEventHandler(lswDACs_ColumnClick);
			this.lswDACs.Click += new EventHandler(lswDACs_Click);
			// Clicking and changing the selection (including with the keyboard) both go to the
			// same handler, so the editor follows the selected row either way.
			this.lswDACs.SelectedIndexChanged += new EventHandler(lswDACs_Click);
			txtDACModifier.Visible = false;

			// Same inline-editor setup as the DAC list, here for digital outputs.
			txtDOModifier= new ExTextBox();
			txtDOModifier.TextAlign = HorizontalAlignment.Left;
			txtDOModifier.BorderStyle = BorderStyle.None;
			txtDOModifier.Enter += new EventHandler(txtDOModifier_Enter);
			txtDOModifier.EnterPress += new ExTextBox.EnterPressDelegate(txtDOModifier_EnterPress);
			txtDOModifier.EscPress += new ExTextBox.EscPressDelegate(txtDOModifier_EscPress);
			txtDOModifier.LostFocus += new EventHandler(Modifier_LostFocus);
			lswDOs.Controls.Add(txtDOModifier);
			this.lswDOs.ColumnClick += new ColumnClickEventHandler(lswDOs_ColumnClick);
			this.lswDOs.Click += new EventHandler(lswDOs_Click);
			this.lswDOs.SelectedIndexChanged += new EventHandler(lswDOs_Click);
			txtDOModifier.Visible = false;

			// Same inline-editor setup again, for the watch list.
			txtWatchModifier= new ExTextBox();
			txtWatchModifier.TextAlign = HorizontalAlignment.Left;
			txtWatchModifier.BorderStyle = BorderStyle.None;
			txtWatchModifier.Enter += new EventHandler(txtWatchModifier_Enter);
			txtWatchModifier.EnterPress += new ExTextBox.EnterPressDelegate(txtWatchModifier_EnterPress);
			txtWatchModifier.EscPress += new ExTextBox.EscPressDelegate(txtWatchModifier_EscPress);
			txtWatchModifier.LostFocus += new EventHandler(Modifier_LostFocus);
			lswWatches.Controls.Add(txtWatchModifier);
			// Only the watch list also gets a KeyDown handler of its own.
			lswWatches.KeyDown += new KeyEventHandler(lswWatches_KeyDown);
			this.lswWatches.ColumnClick += new ColumnClickEventHandler(lswWatches_ColumnClick);
			this.lswWatches.Click += new EventHandler(lswWatches_Click);
			this.lswWatches.SelectedIndexChanged += new EventHandler(lswWatches_Click);
			txtWatchModifier.Visible = false;

			// Fourth inline editor, for property watches; all four share Modifier_LostFocus.
			txtPropertyWatchModifier= new ExTextBox();
			txtPropertyWatchModifier.TextAlign = HorizontalAlignment.Left;
			txtPropertyWatchModifier.BorderStyle = BorderStyle.None;
			txtPropertyWatchModifier.Enter += new EventHandler(txtPropertyWatchModifier_Enter);
			txtPropertyWatchModifier.EnterPress += new ExTextBox.EnterPressDelegate(txtPropertyWatchModifier_EnterPress);
			txtPropertyWatchModifier.EscPress += new ExTextBox.EscPressDelegate(txtPropertyWatchModifier_EscPress);
			txtPropertyWatchModifier.LostFocus += new EventHandler(Modifier_LostFocus);
			lswPropertyWatches.Controls.Add(txtPropertyWatchModifier);
			this.lswPropertyWatches.ColumnClick += new ColumnClickEventHandler(lswPropertyWatches_ColumnClick);
			this.lswPropertyWatches.Click += new EventHandler(lswPropertyWatches_Click);
			this.lswPropertyWatches.SelectedIndexChanged += new EventHandler(lswPropertyWatches_Click);
			txtPropertyWatchModifier.Visible = false;


			// Runs whenever the active MDI child window changes.
			MdiChildActivate += new EventHandler(MainForm_MdiChildActivate);

			this.Resize += new EventHandler(MainForm_Resize);
			// Closing carries CancelEventArgs, so its handler can stop the window from closing.
			this.Closing += new CancelEventHandler(MainForm_Closing);
			this.KeyDown += new KeyEventHandler(MainForm_KeyDown);
			this.KeyPress += new KeyPressEventHandler(MainForm_KeyPress);

			//BEGIN DRAG & DROP DAI TELEFUNCTION
			this.trwTele.MouseMove += new MouseEventHandler(trwTele_MouseMove);
			// MouseMove on the library, resource and favourites trees starts dragging items out of
			// them, as with the tele tree above.
			this.trwLibrary.MouseMove += new MouseEventHandler(trwLibrary_MouseMove);
			this.trwResources.MouseMove += new MouseEventHandler(trwResources_MouseMove);
			this.trwResources.DoubleClick += new EventHandler(trwResources_DoubleClick);
			this.trwFavourites.MouseMove += new MouseEventHandler(trwFavourites_MouseMove);
			//END DRAG & DROP
			this.panLeft.Resize += new EventHandler(panLeft_Resize);
			
			// The form starts with no project loaded.
			this.Project = null;
			
			// Any exception while creating the library images is caught and ignored, so the
			// constructor carries on without them.
			try {
				
				Library.CreateImages();
					
			} catch {
			}
			// This and the next check load a resource set only while the static is still null; a
			// value that is already set is kept, and the two files are looked up in different
			// folders.
			if( PLCSketch.UI.GraphPlc.ImagesResource == null ) {
				PLCSketch.UI.GraphPlc.ImagesResource = System.Resources.ResourceManager.CreateFileBasedResourceManager("plceditor.res", System.Windows.Forms.Application.StartupPath, null);
			}

			if ( RalroVio.Controls.FBD.ImagesResource == null ) {
				RalroVio.Controls.FBD.ImagesResource =  System.Resources.ResourceManager.CreateFileBasedResourceManager("library.res", App.GetExecutionPath(), null);
			}

					
			lswActivities.DoubleClick += new EventHandler(lswActivities_DoubleClick);

			// Hands these controls to the static App helper, so code outside this form can write
			// output, add activities and switch tabs.
			App.OutputWindow = this.txtOutput;
			App.Activities = this.lswActivities;		
			App.Tab = tab;
			tab.SelectedIndexChanged += new EventHandler(tab_SelectedIndexChanged);
			
			// Starts with room for 16 entries; the list still grows if more are added.
			m_diagnostics = new ArrayList(16);


			// The form starts in normal (non-debug) mode.
			this.DebugMode = false;

			App.SetProgressBar(stbProgress, stbAction);
			App.SetAction("");

			// Builds the default ten-row diagnostic layout; the other layout builders below
			// replace it by clearing the list first.
			CreateOtherDiagnostic();
			
			this.DebugMode = false;

			// Work that waits for the form to load runs in MainForm_Load, after this constructor
			// has finished.
			Load += new EventHandler(MainForm_Load);

			//area drag & drop aggiornato
			this.trwExplorer.GotFocus += new EventHandler(trwExplorer_ChangeFocus);
			// All four trees send both focus gained and focus lost to one handler, which receives
			// the tree as sender.
			this.trwExplorer.LostFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwLibrary.GotFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwLibrary.LostFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwFavourites.GotFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwFavourites.LostFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwResources.GotFocus += new EventHandler(trwExplorer_ChangeFocus);
			this.trwResources.LostFocus += new EventHandler(trwExplorer_ChangeFocus);
			// SplitterMoved fires once, after a drag ends, while the Vista MouseMove hook above
			// fires during the drag.
			this.splitterDX.SplitterMoved += new SplitterEventHandler(splitterDX_SplitterMoved);

			
		}


		
		
		/// <summary>
		/// Fills the diagnostic list with ten labelled rows, each with two columns: the label and
		/// an empty value cell. The rows are then reached by position, 0 to 9 (Date at 0 through
		/// "Data Ora Stop" at 9).
		/// </summary>
		void CreateOtherDiagnostic() 
		{
			ListViewItem.ListViewSubItem[] subs = new ListViewItem.ListViewSubItem[2];

			this.lswOtherDiagnostic.Items.Clear();

			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			// The item is built from the two sub-items, so sub-item 0 holds the label and sub-item
			// 1 the value; image index 0 is the icon for every row.
			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			// Setting Text writes into the first sub-item, so the label lands in column one.
			lswOtherDiagnostic.Items[0].Text = "Date";



			// Each row gets a new array and new sub-items, so no sub-item object is shared by two
			// rows.
			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[1].Text = "Time";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[2].Text = "Diagnostic";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[3].Text = "BK Diagnostic";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[4].Text = "Resets";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[5].Text = "WDT Resets";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[6].Text = "WDT Program Reset";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[7].Text = "RTOS 10ms Loops";

			
			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[8].Text = "Data Ora Run";


			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[9].Text = "Data Ora Stop";

		}

		/// <summary>
		/// A two-row layout with only Date (row 0) and Time (row 1); it clears the list first, so
		/// any earlier rows are gone.
		/// </summary>
		void CreateOtherDiagnosticStandAlone() 
		{
			ListViewItem.ListViewSubItem[] subs = new ListViewItem.ListViewSubItem[2];

			lswOtherDiagnostic.Items.Clear();

			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[0].Text = "Date";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 ));

			lswOtherDiagnostic.Items[1].Text = "Time";

		}

		/// <summary>
		/// A 21-row layout with Italian labels; rows come in the order they are added, starting
		/// with "Data" at 0 and ending with "Slave ultimo errore" at 20.
		/// </summary>
		void CreateOtherDiagnosticDDCWce() 
		{
			ListViewItem.ListViewSubItem[] subs = new ListViewItem.ListViewSubItem[2];

			lswOtherDiagnostic.Items.Clear();

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			// Items.Add returns the item it added, so the label is set in the same statement.
			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Data";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Ora";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Stato";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Durata totale Ciclo PLC";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Durata Ciclo Programmi";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Carico Loop PLC";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Aggiornamento Input";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Aggiornamento Output";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Aggiornamento Protocollo";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Durata totale Ciclo PLC Massima";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Ciclo PLC";


			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Ciclo PLC misurato";


			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Trasferimento I/O";

			
			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Copia NVRAM";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Check NVRAM";



			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Scritture HD/SDD";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Tempo Salvataggio";
						
			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Chiamate IO Seriali";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Chiamate Errate IO Seriali";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "COM ultimo errore";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Slave ultimo errore";
		}

		/// <summary>
		/// A ten-row layout, from "Data" at 0 to "AllStoreCallKO" at 9; like the others, it clears
		/// the list and builds a two-column row for each label.
		/// </summary>
		void CreateOtherDiagnosticDDCCompact() 
		{
			ListViewItem.ListViewSubItem[] subs = new ListViewItem.ListViewSubItem[9];

			lswOtherDiagnostic.Items.Clear();

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Data";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Ora";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Diagnostica";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "Reset";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "T Prog Max";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "T Call Slave";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "AllCallIO_KO";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "AllStoreCallIO_KO";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "AllCallKO";

			subs = new ListViewItem.ListViewSubItem[2];
			subs[0] = new ListViewItem.ListViewSubItem();
			subs[1] = new ListViewItem.ListViewSubItem();

			lswOtherDiagnostic.Items.Add ( new ListViewItem(subs,0 )).Text = "AllStoreCallKO";
			
		}

		/// <summary>
		/// a dirty hack to bypass a vista bug with PropertyEditor and TelefunctionGUI
		/// </summary>
		private void splitterDX_MouseMove(object sender, MouseEventArgs e)
		{
			// Acts only while the left button is held, which means only during a drag, and only on
			// the Vista branch.
			if( m_os == OSs.VISTA && e.Button == MouseButtons.Left) {
				PropertyEditorHost.SuspendLayout();
				// Each qualifying mouse move widens the host by one pixel, which forces a new
				// layout; for example, a 200-pixel host dragged across 30 move events ends at 230
				// pixels.
				PropertyEditorHost.Width++;
				PropertyEditorHost.ResumeLayout();
				PropertyEditorHost.Invalidate();

				// The toolbox host gets the same one-pixel widening, with a repaint requested both
				// before and after layout resumes.
				ToolboxHost.SuspendLayout();
				ToolboxHost.Width++;
				ToolboxHost.Invalidate();
				ToolboxHost.ResumeLayout();
				ToolboxHost.Invalidate();
			}
		}

	}
}
