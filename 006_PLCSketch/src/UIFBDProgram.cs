/*
 * Hosts the editor window for one graphical function-block program, or for the sub-diagram of a
 * single code block, and connects each FBD canvas to the main window, the controller channel and
 * the project. The first constructor builds one tab per diagram of the program through
 * FillWithDiagram. The second shows a single docked canvas and hides the tab control. Both wire
 * the same canvas events to the handlers here, which open block dialogs, rename and reset pasted
 * blocks, build context menus and drive debug paging. Properties such as Operation, Zoom and
 * DrawGrid apply a value to every tab in program mode, or to the lone canvas in sub-diagram mode,
 * and read it back from the first tab. Context-menu handlers rely on fbd_BeforeMenuShow having
 * first stored the right-clicked object in m_beforeMenuShowObject.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using RalroVio.Controls;
using SelriVo.Icons;
using PLCSketch.UI;

using System.Xml.Serialization;
using DataLoggers;

namespace PLCSketch
{
	/// <summary>
	/// Finestra che visualizza il programma grafico.
	/// </summary>
	public class UIFBDProgram : System.Windows.Forms.Form
	{
		/// <summary>
		/// Upper bound checked in m_mnuAddDiagram_Click before a diagram is added. With the value
		/// 1, a new sheet can only be added while the program has no diagrams at all.
		/// </summary>
		private const int MAX_DIAGRAMS = 1;
		/// <summary>
		/// One-shot switch read by newfbd_DropBlock. When true, the variable wizard is skipped for
		/// the next drop, and the drop handler then resets the switch to false, so it affects only
		/// one paste.
		/// </summary>
		public  static bool AvoidWizardWindow = false;
		
		// ATTRIBUTES
		private	FBDProgram			m_program;
		/// <summary>
		/// Set only by CloseAnyway; lets UIFBDProgram_Closing skip the save prompt.
		/// </summary>
		private	bool				m_closeanyway;
		private System.Windows.Forms.TabControl tabs;
		private System.Windows.Forms.ImageList			iml;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Object under the mouse when the canvas context menu was last built. The menu click
		/// handlers read it, and some of them clear it afterwards.
		/// </summary>
		private object m_beforeMenuShowObject;
        /// <summary>
        /// Canvas that raised the last context menu; mnuProperty_Click uses it to select the newly
        /// added property block.
        /// </summary>
        private FBD m_beforeMenuShowFBD;
		/// <summary>
		/// True in the sub-diagram constructor. Many members then address the single canvas at
		/// Controls[1] instead of the tab pages.
		/// </summary>
		internal bool						m_editSubDiagram;
		/// <summary>
		/// Sub-diagram shown in this form. newfbd_ClickOnBlock compares it to find an already open
		/// child form, and newfbd_DropBlock collects block names from it.
		/// </summary>
		internal RalroVio.Controls.Diagram		m_diagram;
		public	System.Windows.Forms.HelpProvider help;
		private System.Windows.Forms.ContextMenu		mnu;
		/// <summary>
		/// Open child forms for block sub-diagrams. form_Closed removes an entry when its form
		/// closes, and UIFBDProgram_Closing closes them all.
		/// </summary>
		ArrayList m_subdiagramforms;
		private GraphicMenuItem							m_mnuAddDiagram;
		private GraphicMenuItem							m_mnuRemoveDiagram;
		private GraphicMenuItem							m_mnuRenameDiagram;
		private bool m_debugmode;

		/// <summary>
		/// Indices into the iml image list used for the tab context menu icons; image 0 is the tab
		/// icon set in FillWithDiagram.
		/// </summary>
		enum MenuImages
        {
			AddDiagram = 1,
			RemoveDiagram = 2
        };

		/// <summary>
		/// Controller owning the shown program, or null before a program is set.
		/// </summary>
		public PLC Plc
		{
			get
			{
				if(m_program!=null)
					return m_program.PLC;
				else
					return null;
			}
		}

		/// <summary>
		/// Flag kept in m_debugmode and pushed to every tab canvas, and also to the single canvas
		/// in sub-diagram mode. In sub-diagram mode the tab control has no pages, so the loop does
		/// nothing there.
		/// </summary>
		public bool DebugMode
		{
			get { return m_debugmode; }
			set 
			{ 
				m_debugmode = value; 
				
				foreach (TabPage t in this.tabs.TabPages)
				{
					((FBD)t.Controls[0]).DebugMode = value;
				}
				// Controls[1] is the canvas added by the sub-diagram constructor, after
				// InitializeComponent had already added the tab control as Controls[0].
				if(m_editSubDiagram)
					((FBD)Controls[1]).DebugMode = value;
			}
		}

		/// <summary>
		/// Programma grafico rappresentato dal form.
		/// </summary>
		public FBDProgram Program 
		{
			get { return m_program; }
			// Replacing the program rebuilds every tab from its diagrams, renumbers Diagram.Index,
			// and then overrides the designer's hot-tracking and right-side tab layout.
			set
			{
				// set the program
				m_program=value;
				// cleat the diagram form
				tabs.TabPages.Clear();
				foreach(Diagram m in m_program.Diagrams)
				{
					FillWithDiagram(m,false,m_program);
				}

				// Diagram.Index must match list position because newfbd_UndoMade writes undone
				// diagrams back by that index.
				FillIndex();

				tabs.HotTrack=false;
				tabs.Alignment=TabAlignment.Top;
			}
		}

		/// <summary>
		/// Operazione da svolgere.
		/// </summary>
		public	FBD.Operations Operation
		{
			// Broadcasts the mode to all canvases, then mirrors it on the main window's
			// Move/Connect toolbar buttons. MdiParent must be the MainForm for this to work.
			set
			{
				if(!m_editSubDiagram)
				{
					foreach(TabPage t in this.tabs.TabPages)					
					{
						((FBD)t.Controls[0]).Operation=value;
					}
				}
				else
				{
					((FBD)Controls[1]).Operation=value;
				}
				// Choosing Move also restores the arrow cursor on this form. Any other value is
				// shown as Connect on the toolbar.
				if(value == FBD.Operations.Move)
				{
					if(!m_editSubDiagram)
						((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).Operation = FBD.Operations.Move;
					((MainForm)MdiParent).tlbMove.Pushed = true;
					((MainForm)MdiParent).tlbConnect.Pushed = false;
					Cursor = Cursors.Arrow;
				}
				else
				{
					((MainForm)MdiParent).tlbMove.Pushed = false;
					((MainForm)MdiParent).tlbConnect.Pushed = true;
				}
			}
			// Reads the mode from the first tab only; the setter keeps all tabs equal, so one tab
			// stands for all of them.
			get
			{
				if (!m_editSubDiagram)
				{
					return ((FBD)tabs.TabPages[0].Controls[0]).Operation;
				}	
				else
				{
					return ((FBD)Controls[1]).Operation;
				}
			}
		}

		/// <summary>
		/// Same pattern as Operation: the setter fans out to all canvases, and the getter reads the
		/// first tab or the single sub-diagram canvas.
		/// </summary>
		public bool ActiveShowValues
		{
			set 
			{
				if(!m_editSubDiagram)
				{
					foreach(TabPage t in this.tabs.TabPages)					
					{
						((FBD)t.Controls[0]).ShowValues = value;
					}
				}
				else
				{
					((FBD)Controls[1]).ShowValues = value;
				}
			}
			get 
			{
				if(!m_editSubDiagram)
				{
					return ((FBD)tabs.TabPages[0].Controls[0]).ShowValues;
				}
				else
				{
					return ((FBD)Controls[1]).ShowValues;
				}
			}
		}

		/// <summary>
		/// Pulisce la selezione degli oggetti.
		/// </summary>
		public	void ClearSelection()
		{
			// Only tab canvases are cleared; the single canvas of a sub-diagram form is not
			// reached by this loop.
			foreach(TabPage t in this.tabs.TabPages)					
			{
				((FBD)t.Controls[0]).ClearSelection();
			}
		}

		/// <summary>
		/// Flag che forza il disegno della griglia.
		/// </summary>
		public	bool DrawGrid
		{
			get
			{
				if(!m_editSubDiagram)
				{
					// se è attiva una disegna sempre la stessa griglia
					return ((FBD)tabs.TabPages[0].Controls[0]).DrawGrid;
				}
				else
				{
					return ((FBD)Controls[1]).DrawGrid;
				}
			}
			// Besides updating the canvases, the grid choice is copied into the program's
			// ShowGrid, so the program keeps the last value that was applied.
			set
			{
				if(!m_editSubDiagram)
				{
					foreach(TabPage t in this.tabs.TabPages)					
					{
						((FBD)t.Controls[0]).DrawGrid=value;
						// Runs per tab, but every tab receives the same value, so ShowGrid ends up
						// equal to the requested value.
						m_program.ShowGrid=((FBD)t.Controls[0]).DrawGrid;
					}
				}
				else
				{
					((FBD)Controls[1]).DrawGrid=value;
					m_program.ShowGrid=((FBD)Controls[1]).DrawGrid;
				}
			}
		}

		/// <summary>
		/// Flag che forza il disegno della griglia.
		/// </summary>
		public	bool DrawRunGrid
		{
			get
			{
				if(!m_editSubDiagram)
				{
					// se è attiva una disegna sempre la stessa griglia
					return ((FBD)tabs.TabPages[0].Controls[0]).DrawRunGrid;
				}
				else
				{
					return ((FBD)Controls[1]).DrawRunGrid;
				}
			}
			// Run-time grid flag, spread to every canvas the same way as DrawGrid but not stored
			// on the program.
			set
			{
				if(!m_editSubDiagram)
				{
					foreach(TabPage t in this.tabs.TabPages)
					{
						((FBD)t.Controls[0]).DrawRunGrid=value;
					}
				}
				else
				{
					((FBD)Controls[1]).DrawRunGrid=value;
				}
			}
		}

		/// <summary>
		/// Zoom del diagramma.
		/// </summary>
		public	float Zoom
		{
			get
			{
				if(!m_editSubDiagram)
				{
					return ((FBD)tabs.TabPages[0].Controls[0]).Zoom;
				}
				else
				{
					return ((FBD)Controls[1]).Zoom;
				}
			}
			// Zoom factor applied to every canvas. The getter returns the first tab's value, which
			// matches all tabs after a set.
			set
			{
				if(!m_editSubDiagram)
				{
					foreach(TabPage t in this.tabs.TabPages)					
					{
						((FBD)t.Controls[0]).Zoom=value;
					}
				}
				else
				{
					((FBD)Controls[1]).Zoom=value;
				}
			}
		}

		/// <summary>
		/// Crea il form per il programma grafico.
		/// </summary>
		public UIFBDProgram(FBDProgram program)
		{
			// Order matters: InitializeComponent creates tabs, iml and mnu, which CreateMainMenu
			// and the Program setter both use.
			m_subdiagramforms = new System.Collections.ArrayList();
			//
			// Flag per dire che non sono dentro un sotto-diagramma
			//
			m_editSubDiagram=false;

			//
			// Required for Windows Designer Support
			//
			InitializeComponent();		
			// The save prompt flag starts cleared, so closing normally asks about unsaved changes.
			CreateMainMenu();
			m_closeanyway=false;

			// inseriscilo nella lista dei programmi aperti
			if (!App.CurrentProject.m_PLCOpened.ContainsKey(program.PLC.Path))
				App.CurrentProject.m_PLCOpened.Add(program.PLC.Path,program.PLC);

			// set the program
			Program = program;

			// set name
			Text=program.FileName;

			// set events handler
			KeyPress += new KeyPressEventHandler(UIFBDProgram_KeyPress);
			// The same handlers are attached in both constructors, so tab and sub-diagram forms
			// behave alike on activation, closing and keys.
			Activated +=new EventHandler(UIFBDProgram_Activated);
			Deactivate +=new EventHandler(UIFBDProgram_Deactivated);
			this.Closing +=new CancelEventHandler(UIFBDProgram_Closing);
			this.Closed +=new System.EventHandler(UIFBDProgram_Closed);
		}

		/// <summary>
		/// Crea il form per il sotto-programma di un blocco
		/// </summary>
		public UIFBDProgram(Diagram diagram, string text, FBDProgram program)
		{
			//
			// Flag per dire di sono dentro un sotto-diagramma
			//
			m_editSubDiagram=true;
			// Sub-diagram form: shares the parent's program but edits only this diagram, so the
			// property setters use the single canvas.
			m_diagram = diagram;
			m_program = program;

			m_subdiagramforms = new System.Collections.ArrayList();

			//
			// Required for Windows Designer Support
			//
			InitializeComponent();		
			CreateMainMenu();
			m_closeanyway=false;
			// The tab control stays in Controls[0] but hidden; the canvas added below becomes
			// Controls[1].
			tabs.Visible = false;

			// set name
			Text=text;

			// crea il controllo dentro la finestra
			FBD newfbd = new FBD();
			// The sheet size comes from the program, so a sub-diagram canvas has the same page
			// size as the main sheets.
			newfbd.SheetSize = program.GetSize();
			newfbd.CoordinateChange += new FBD.CoordinateChangeDelegate(newfbd_CoordinateChange);
			// Distinct background marks this window as a block's inner diagram rather than a
			// program sheet.
			newfbd.BackColor = System.Drawing.Color.LightGoldenrodYellow;
			newfbd.ClickOnBlock += new FBD.ClickOnBlockDelegate(newfbd_ClickOnBlock);
			newfbd.DropBlock += new FBD.DropBlockDelegate(newfbd_DropBlock);
			newfbd.CopyBlock += new FBD.CopyBlockDelegate(newfbd_CopyBlock);
			newfbd.CheckDropBlock += new FBD.CheckDropBlockDelegate(newfbd_CheckDropBlock);
			newfbd.Location = new System.Drawing.Point(0, 0);
			newfbd.SheetSize = program.GetSize();
			newfbd.Border = FBD.BorderType.Line;
			newfbd.Dock = System.Windows.Forms.DockStyle.Fill;
			newfbd.Diagram = diagram;
			this.Controls.Add(newfbd);
			// Same event wiring as FillWithDiagram except that ClickOnTextCell is not attached, so
			// text-cell clicks are not handled here.
			newfbd.BeforeMenuShow += new FBD.BeforeMenuShowDelegate(fbd_BeforeMenuShow);
			newfbd.SelectNewBlock += new FBD.SelectNewBlockDelegate(newfbd_SelectNewBlock);
			newfbd.DeselectAllBlocks += new FBD.DeselectAllBlocksDelegate(newfbd_DeselectAllBlocks);
			newfbd.DeleteBlock += new FBD.DeleteBlockDelegate(newfbd_DeleteBlock);
			newfbd.HelpOnBlock += new FBD.HelpOnBlockDelegate(newfbd_HelpOnBlock);
			newfbd.UndoMade += new FBD.UndoDelegate(newfbd_UndoMade);
			newfbd.EventOnDebug += new FBD.EventOnDebugAreaDelegate(newfbd_EventOnDebug);
			newfbd.ExportToLibrary += new FBD.ExportToLibraryDelegate(newfbd_ExportToLibrary);

			// set events handler
			KeyPress += new KeyPressEventHandler(UIFBDProgram_KeyPress);
			Activated +=new EventHandler(UIFBDProgram_Activated);
			Deactivate +=new EventHandler(UIFBDProgram_Deactivated);
			Closing +=new CancelEventHandler(UIFBDProgram_Closing);
			Closed +=new EventHandler(UIFBDProgram_Closed);
		}


		/// <summary>
		/// Scrolls the 10-element window that the debug view shows for an array pin, under the main
		/// window's debug lock. The window is kept inside 0..Len-1. Example with Len 25 showing
		/// 10..19: PageDown gives 20..29, the end is clamped to 24 and the start becomes 15. Pins
		/// that are not arrays are ignored.
		/// </summary>
		private void newfbd_EventOnDebug(FBD.EventOnDebugAreaArgs e)
		{
			// The lock is shared with whatever reads NewStartIndexArray and NewEndIndexArray, so
			// both indices change together.
			System.Threading.Monitor.Enter(((MainForm)ParentForm).DebugSemaphore);

			if ((e.Pin.Type & Pin.Types.ARRAY) != 0)
			{
				switch(e.DebugAreaKey)
				{
					case (System.Windows.Forms.Keys.Down):
					{
						e.Pin.NewStartIndexArray++;
						e.Pin.NewEndIndexArray++;
						// Scrolling past the last element pins the window to the final 10 entries,
						// or to the whole array when it has fewer than 10.
						if (e.Pin.NewEndIndexArray >= e.Pin.Len)
						{
							e.Pin.NewEndIndexArray = e.Pin.Len - 1;
							e.Pin.NewStartIndexArray = e.Pin.NewEndIndexArray - 10 + 1;
							if (e.Pin.NewStartIndexArray < 0)
								e.Pin.NewStartIndexArray = 0;
						}
						break;
					}
					case (System.Windows.Forms.Keys.Up):
					{
						e.Pin.NewStartIndexArray--;
						e.Pin.NewEndIndexArray--;
						// Scrolling above index 0 snaps back to the first page, 0..9, shortened to
						// Len-1 for short arrays.
						if (e.Pin.NewStartIndexArray < 0)
						{
							e.Pin.NewEndIndexArray = Math.Min(e.Pin.Len - 1, 10 - 1);
							e.Pin.NewStartIndexArray = 0;
						}
						break;
					}
					case (System.Windows.Forms.Keys.PageUp):
					{
						e.Pin.NewStartIndexArray = e.Pin.NewStartIndexArray - 10;
						e.Pin.NewEndIndexArray = e.Pin.NewEndIndexArray - 10;
						if (e.Pin.NewStartIndexArray < 0)
						{
							e.Pin.NewEndIndexArray = Math.Min(e.Pin.Len - 1, 10 - 1);
							e.Pin.NewStartIndexArray = 0;
						}
						break;
					}
					case (System.Windows.Forms.Keys.PageDown):
					{
						e.Pin.NewStartIndexArray = e.Pin.NewStartIndexArray + 10;
						e.Pin.NewEndIndexArray = e.Pin.NewEndIndexArray + 10;
						if (e.Pin.NewEndIndexArray >= e.Pin.Len)
						{
							e.Pin.NewEndIndexArray = e.Pin.Len - 1;
							e.Pin.NewStartIndexArray = e.Pin.NewEndIndexArray - 10 + 1;
							if (e.Pin.NewStartIndexArray < 0)
								e.Pin.NewStartIndexArray = 0;
						}
						break;
					}
					// End shows the last 10 elements; with Len 4 this gives start 0 and end 3.
					case (System.Windows.Forms.Keys.End):
					{
						e.Pin.NewEndIndexArray = e.Pin.Len - 1;
						e.Pin.NewStartIndexArray = e.Pin.NewEndIndexArray - 10 + 1;
						if (e.Pin.NewStartIndexArray < 0)
							e.Pin.NewStartIndexArray = 0;
						break;
					}
					case (System.Windows.Forms.Keys.Home):
					{
						e.Pin.NewStartIndexArray = 0;
						e.Pin.NewEndIndexArray = Math.Min(e.Pin.Len - 1, 10 - 1);
						break;
					}
				}
			}

			System.Threading.Monitor.Exit(((MainForm)ParentForm).DebugSemaphore);
		}

		/// <summary>
		/// Create main fbd menu
		/// </summary>
		private void CreateMainMenu()
		{
			// Builds the tab strip's context menu (add, separator, remove, rename). The items are
			// kept in fields so tabs_MouseDown can enable or disable Remove.
			Color backgroundleft = Color.FromArgb(230, 230, 230);
			Color backgroundright = Color.White;

			// The image index comes from MenuImages, so the enum values must match the order of
			// images stored in iml.
			m_mnuAddDiagram = new GraphicMenuItem(App.Resources.GetString("MENU_DIAGRAM_ADD"), iml.Images[(int)MenuImages.AddDiagram], SystemInformation.MenuFont);
			m_mnuAddDiagram.BackgroudColorLeft = backgroundleft;
			m_mnuAddDiagram.BackgroudColorRight = backgroundright;
			mnu.MenuItems.Add(m_mnuAddDiagram);
			m_mnuAddDiagram.Click+=new EventHandler(m_mnuAddDiagram_Click);

			GraphicMenuItem mnuItemSep1 = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
			mnuItemSep1.BackgroudColorLeft = backgroundleft;
			mnuItemSep1.BackgroudColorRight = backgroundright;
			mnu.MenuItems.Add(mnuItemSep1);

			m_mnuRemoveDiagram = new GraphicMenuItem(App.Resources.GetString("MENU_DIAGRAM_REMOVE"), iml.Images[(int)MenuImages.RemoveDiagram], SystemInformation.MenuFont);
			m_mnuRemoveDiagram.BackgroudColorLeft = backgroundleft;
			m_mnuRemoveDiagram.BackgroudColorRight = backgroundright;
			mnu.MenuItems.Add(m_mnuRemoveDiagram);
			m_mnuRemoveDiagram.Click+=new EventHandler(m_mnuRemoveDiagram_Click);

			m_mnuRenameDiagram = new GraphicMenuItem(App.Resources.GetString("MENU_DIAGRAM_RENAME"), null, SystemInformation.MenuFont);
			m_mnuRenameDiagram.BackgroudColorLeft = backgroundleft;
			m_mnuRenameDiagram.BackgroudColorRight = backgroundright;
			mnu.MenuItems.Add(m_mnuRenameDiagram);
			m_mnuRenameDiagram.Click+=new EventHandler(m_mnuRenameDiagram_Click);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Standard designer disposal; components holds the image list created in
			// InitializeComponent.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Adds one tab hosting a new canvas for the diagram and wires all canvas events.
		/// newdiagram asks for an automatic sheet name. Layout is suspended so the tab and canvas
		/// are set up in one pass.
		/// </summary>
		private void FillWithDiagram(RalroVio.Controls.Diagram diagram,bool newdiagram,FBDProgram program)
		{
			// Non fare il ridisegno ad ogni piccola modifica
			SuspendLayout();

			// Calcola il riferimento ai blocchi
			diagram.CompleteDeserialize();

			// cambia il nome se diagramma nuovo
			if (newdiagram)
			{
				// Picks the lowest sheet number from 1 to 99 whose formatted name no diagram
				// already uses. Example: with sheets 1 and 3 present, the new diagram is named
				// with 2. If all 99 are taken, the name is left unchanged.
				for(int i=1;i<100;i++)
				{
					int index = i;
					bool exist=false;
					foreach(Diagram d in m_program.Diagrams)
					{						
						if(string.Format(App.Resources.GetString("STRING_SHEET"), i) == d.Name)
						{
							exist = true;
						}
					}
					if(!exist)
					{
						diagram.Name = String.Format(App.Resources.GetString("STRING_SHEET"), index);
						break;
					}
				}
			}		

			// aggiungi una nuova tab per ogni pagina
			TabPage newtab = new TabPage(diagram.Name);
			tabs.TabPages.Add(newtab);

			// crea il controllo dentro la finestra
			FBD newfbd = new FBD();
			// New canvases start in the form's current debug state so a tab added during debugging
			// matches the others.
			newfbd.DebugMode = this.m_debugmode;
			newfbd.SheetSize = program.GetSize();
			// Image 0 of iml is the tab icon; 1 and 2 are reserved for the menu icons.
			newtab.ImageIndex = 0;
			newfbd.Border = FBD.BorderType.Line;
			newfbd.Dock = DockStyle.Fill;
			newfbd.Diagram = diagram;
			newtab.Controls.Add(newfbd);

			// AGGIUNGI I GESTORI DELLE CALLBACK
			newfbd.BeforeMenuShow += new FBD.BeforeMenuShowDelegate(fbd_BeforeMenuShow);
			newfbd.ExportToLibrary += new FBD.ExportToLibraryDelegate(newfbd_ExportToLibrary);

			newfbd.CoordinateChange += new FBD.CoordinateChangeDelegate(newfbd_CoordinateChange);
			newfbd.ClickOnBlock += new FBD.ClickOnBlockDelegate(newfbd_ClickOnBlock);
			newfbd.ClickOnTextCell += new FBD.ClickOnTextCellDelegate(newfbd_ClickOnTextCell);
			newfbd.DropBlock += new FBD.DropBlockDelegate(newfbd_DropBlock);
			newfbd.CopyBlock += new FBD.CopyBlockDelegate(newfbd_CopyBlock);
			newfbd.CheckDropBlock += new FBD.CheckDropBlockDelegate(newfbd_CheckDropBlock);
			newfbd.SelectNewBlock += new FBD.SelectNewBlockDelegate(newfbd_SelectNewBlock);
			newfbd.DeselectAllBlocks += new FBD.DeselectAllBlocksDelegate(newfbd_DeselectAllBlocks);
			newfbd.DeleteBlock += new FBD.DeleteBlockDelegate(newfbd_DeleteBlock);
			newfbd.HelpOnBlock += new FBD.HelpOnBlockDelegate(newfbd_HelpOnBlock);
			newfbd.UndoMade += new FBD.UndoDelegate(newfbd_UndoMade);
			newfbd.EventOnDebug += new FBD.EventOnDebugAreaDelegate(newfbd_EventOnDebug);

			ResumeLayout();
		}

		/// <summary>
		/// Esporta in libreria il diagramma
		/// </summary>
		private void newfbd_ExportToLibrary(FBD.ExportToLibraryArgs e)
		{
			// Library root depends on the controller kind: stand-alone controllers use their own
			// subfolder under the documents library.
			string basedir;
			if(Program.PLC as StandAlonePLC != null)
				basedir = App.GetDocumentsPath()+"\\Libreria\\StandAlone";		
			else
				basedir = App.GetDocumentsPath()+"\\Libreria";		
				
			DirectoryInfo libdir = new DirectoryInfo(basedir);
			
			// The exported module carries every project structure, plus every memory variable that
			// is not an alarm variable from both the program and its controller, so the diagram
			// can be re-imported with its data types and variables.
			LibDiagram ld = LibDiagram.Create(e.Diagram);
			foreach(object o in App.CurrentProject.Structures)
			{
				ld.ExportStructures.Add(o);
			}
			foreach(object o in this.Program.Variables)
			{
				if((o as Variable) is MemoryVariable & !(o is AlarmVariable))
				{
					ld.ExportVariables.Add(o);
				}
			}
			foreach(object o in this.Program.PLC.Variables)
			{
				if((o as Variable) is MemoryVariable & !(o is AlarmVariable))
				{
					ld.ExportVariables.Add(o);
				}
			}
	
			// salva in libreria
			SaveFileDialog exportdlg = new SaveFileDialog();
			exportdlg.Title = App.Resources.GetString("CAPTION_EXPORTTOLIBRARY");
			exportdlg.InitialDirectory = basedir + "\\Moduli Utente";
			exportdlg.Filter = App.Resources.GetString("STRING_LIBRARYFILES")+"(*.lib)|*.lib";
			if(exportdlg.ShowDialog()==DialogResult.OK)
			{
				// messaggio di avviso esportazione nella libreria globale
				DialogResult dr = DialogResult.Yes;
				// Files saved outside the documents library folder need the user's confirmation; a
				// prefix test on the full path decides whether the file is inside.
				string docdir = new DirectoryInfo(App.GetDocumentsPath()+"\\Libreria").FullName;
				if(exportdlg.FileName.Length<docdir.Length || exportdlg.FileName.Substring(0,docdir.Length)!=docdir)
				{
					dr = MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_SAVEOUTUSERLIB"),docdir),App.Resources.GetString("MESSAGE_CAPTION_LIBMODULE"),
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Question);
				}
				// salva il modulo utente
				if(dr==DialogResult.Yes)
				{
					// The module is only written when the target is inside the library or the user
					// answered Yes.
					ld.ImageIndex=46;
					ld.Save(exportdlg.FileName);
				}
			}
			// ricarica la libreria per visualizzare le modifiche
			try
			{
				((MainForm)MdiParent).LoadUserLibrary();
			}
			catch(Exception ec)
			{
				MessageBox.Show(this,string.Format(App.Resources.GetString("MESSAGE_CANNOTLOADEU"),ec.Message),App.Resources.GetString("CAPTION_INIT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Posiziona il diagramma sul messaggio
		/// </summary>
		public void GoToLocation(Message message)
		{
			// Finds the tab whose title equals the message's sheet name, scrolls to the recorded
			// point and shows the text there. The colour is red for errors, blue for warnings and
			// green otherwise. Only tab canvases are searched, and when no tab matches nothing is
			// shown.
			foreach(TabPage tp in tabs.TabPages)
			{
				if(tp.Text == ((FBDMessageFinder)message.MessageFinder).SheetName)
				{ 
					Point p = ((FBDMessageFinder)message.MessageFinder).Location;
					FBD f = (FBD)tp.Controls[0];
					f.MakeVisible(p);
					f.DrawMessage = true;
					if (message is Error)
					{
						f.MessageBackColor = Color.Red;
						f.Message = App.Resources.GetString("STRING_ERROR") + "\n" + message.Description;
					}
					else if (message is Warning)
					{
						f.Message = App.Resources.GetString("STRING_WARNING") + "\n" + message.Description; 
						f.MessageBackColor = Color.Blue;
					}
					else
					{
						f.Message = App.Resources.GetString("STRING_MESSAGE") + "\n" + message.Description; 
						f.MessageBackColor = Color.Green;
					}
					f.MessageLocation = p;
					break;
				}
			}
		}
	
		/// <summary>
		/// Chiude la finestra senza nessun messaggio
		/// </summary>
		public void CloseAnyway()
		{
			// Closing through here bypasses the unsaved-changes question in UIFBDProgram_Closing.
			m_closeanyway=true;
			Close();
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIFBDProgram));
			this.tabs = new System.Windows.Forms.TabControl();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.help = new System.Windows.Forms.HelpProvider();
			this.mnu = new System.Windows.Forms.ContextMenu();
			this.SuspendLayout();
			this.tabs.Alignment = System.Windows.Forms.TabAlignment.Right;
			this.tabs.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabs.HotTrack = true;
			this.tabs.ImageList = this.iml;
			this.tabs.Location = new System.Drawing.Point(0, 0);
			this.tabs.Multiline = true;
			this.tabs.Name = "tabs";
			this.tabs.SelectedIndex = 0;
			this.tabs.Size = new System.Drawing.Size(824, 430);
			this.tabs.TabIndex = 0;
			this.tabs.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tabs_MouseDown);
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Purple;
			this.iml.Images.SetKeyName(0, "");
			this.iml.Images.SetKeyName(1, "");
			this.iml.Images.SetKeyName(2, "");
			this.help.HelpNamespace = "Help.chm";
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(824, 430);
			this.Controls.Add(this.tabs);
			this.DoubleBuffered = true;
			this.help.SetHelpKeyword(this, "");
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.Name = "UIFBDProgram";
			this.help.SetShowHelp(this, true);
			this.Text = "UIFBDProgram";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// On activation every canvas is reset to Move with messages hidden, and this program's
		/// controller becomes the main window's current one. Debug display is switched on only when
		/// the main window is in debug mode and this controller is debugging. When the main window
		/// is not in debug mode, it is switched off.
		/// </summary>
		private void UIFBDProgram_Activated(object sender, EventArgs e)
		{
			// Lets pending window messages run before the canvases are changed.
			System.Windows.Forms.Application.DoEvents();
			UIFBDProgram_Deactivated(null,null);
			((MainForm)MdiParent).CurrentPLC = this.Plc;
			if (((MainForm)MdiParent).DebugMode)
			{
				if (Plc.Debugging)
				{
					ActiveShowValues = true;
					DebugMode = true;
				}
			}
			else
			{
				ActiveShowValues = false;
				DebugMode = false;
			}
		}

		/// <summary>
		/// Resets each tab to Move and hides any message balloon left by GoToLocation.
		/// </summary>
		private void UIFBDProgram_Deactivated(object sender, EventArgs e)
		{
			// Svuota lo stato delle toolbar e del puntatore
			foreach(TabPage t in this.tabs.TabPages)
			{
				((FBD)t.Controls[0]).Operation=FBD.Operations.Move;
				((FBD)t.Controls[0]).DrawMessage = false;
			}
		}

		/// <summary>
		/// Only program forms are registered in the controller's OpenPrograms, so sub-diagram forms
		/// remove nothing.
		/// </summary>
		private void UIFBDProgram_Closed(object sender, EventArgs e)
		{
			// rimuovi il programma dalla lista dei programmi aperti
			if(!m_editSubDiagram)
				this.Program.PLC.OpenPrograms.Remove(this.Program);
		}

		/// <summary>
		/// For a program form with changes, asks Yes/No/Cancel. Yes saves to the program's file, No
		/// closes without saving, and Cancel stops the close. CloseAnyway skips the question.
		/// </summary>
		private void UIFBDProgram_Closing(object sender, CancelEventArgs e)
		{
			if(!m_editSubDiagram)
			{
				if(m_closeanyway)
					return;
				if(Program.IsChanged())
				{
					DialogResult dr = MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_SAVEPROGRAM"),m_program.Name),App.Resources.GetString("MESSAGE_CAPTION_SAVE"),
						MessageBoxButtons.YesNoCancel,
						MessageBoxIcon.Question);
					if(dr==DialogResult.Yes)
					{							
						Program.Save(Program.FileName);
					}						
					if(dr==DialogResult.Cancel)
					{
						e.Cancel=true;
					}
				}
			}

			// prova a chiudere anche tutti i sotto diagrammi, se posso
			if (!e.Cancel)
			{
				// The form_Closed handler is detached first because it removes entries from
				// m_subdiagramforms, and changing the list while it is being enumerated would
				// throw.
				foreach (Form f in m_subdiagramforms)
				{
					f.Closed -= new EventHandler(form_Closed);
					f.Close();
				}
			}
		}

		/// <summary>
		/// Keyboard shortcuts: s saves, c and m switch the selected tab to Connect or Move (ignored
		/// in debug mode), + and - zoom through the main window, and Escape (char 27) leaves
		/// Connect mode.
		/// </summary>
		private void UIFBDProgram_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar=='s')
			{
				m_program.Save();
			}
			// gestisci selezione con C
			if (e.KeyChar=='c' && !m_debugmode)
			{
				((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).Operation = FBD.Operations.Connect;
				((MainForm)MdiParent).tlbMove.Pushed = false;
				((MainForm)MdiParent).tlbConnect.Pushed = true;
			}
			// gestisci selezione con M
			if (e.KeyChar=='m' && !m_debugmode)
			{
				((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).Operation = FBD.Operations.Move;
				((MainForm)MdiParent).tlbMove.Pushed = true;
				((MainForm)MdiParent).tlbConnect.Pushed = false;
			}

			// ZOOM
			if (e.KeyChar=='+')
				((MainForm)MdiParent).ZoomPlus();

			if (e.KeyChar=='-')
				((MainForm)MdiParent).ZoomMinus();

			// gestisci selezione con ESCAPE
			if (e.KeyChar == 27)	
				if (this.Operation == FBD.Operations.Connect)
				{				
					this.Operation = FBD.Operations.Move;
				}
		}

		/// <summary>
		/// In debug mode, opens the setpoint dialog for a supported regulator block. Before the
		/// dialog, the controller's current setpoints are loaded into the block's default buffer,
		/// so the dialog shows live values. After an OK and a confirmation, that buffer is written
		/// to controller RAM. Block types with no branch here show no dialog, and nothing is
		/// written or restored.
		/// </summary>
		private void ShowWindowSPBlock (Block block) 
		{
			DialogResult result = DialogResult.Cancel;
			MainForm main = (MainForm)ParentForm;

			byte[] savesetpointbuffer = null;

			if(block is PIDBlock)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPID m = new UISPPID((PIDBlock)block);
				result = m.ShowDialog(this);
			}
			else if(block is PIDBlockSA)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPIDSA m = new UISPPIDSA((PIDBlockSA)block);
				result = m.ShowDialog(this);
			}
			else if(block is PIDBlockC)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPIDC m = new UISPPIDC((PIDBlockC)block);
				result = m.ShowDialog(this);
			}
			else if(block is ROnOffBlock)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPROnOff m = new UISPROnOff((ROnOffBlock)block);
				result = m.ShowDialog(this);
			}
			else if(block is ROnOffBlockC)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPROnOffC m = new UISPROnOffC((ROnOffBlockC)block);
				result = m.ShowDialog(this);
			}
			else if(block is ROnOffBlockSA)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPROnOffSA m = new UISPROnOffSA((ROnOffBlockSA)block);
				result = m.ShowDialog(this);
			}
			else if(block is POnOffBlock)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPOnOff m = new UISPPOnOff((POnOffBlock)block);
				result = m.ShowDialog(this);
			}
			else if(block is POnOffBlockSA)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPOnOffSA m = new UISPPOnOffSA((POnOffBlockSA)block);
				result = m.ShowDialog(this);
			}
			else if(block is POnOffBlockC)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPOnOffCompact m = new UISPPOnOffCompact((POnOffBlockC)block);
				result = m.ShowDialog(this);
			}
			else if(block is CompensatorBlock)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPCompensator m = new UISPCompensator((CompensatorBlock)block);
				result = m.ShowDialog(this);
			}
			else if(block is CompensatorBlockSA)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPCompensatorSA m = new UISPCompensatorSA((CompensatorBlockSA)block);
				result = m.ShowDialog(this);
			}
			else if(block is CompensatorBlockC)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPCompensatorC m = new UISPCompensatorC((CompensatorBlockC)block);
				result = m.ShowDialog(this);
			}
			else if(block is CompensatorBlockWce)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPCompensatorWce m = new UISPCompensatorWce((CompensatorBlockWce)block);
				result = m.ShowDialog(this);
			}
			else if(block is ROnOffBlockWce)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPROnOffWce m = new UISPROnOffWce((ROnOffBlockWce)block);
				result = m.ShowDialog(this);
			}
			else if(block is PIDBlockWce)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPIDWce m = new UISPPIDWce((PIDBlockWce)block);
				result = m.ShowDialog(this);
			}
			else if(block is POnOffBlockWce)
			{
				ReadSetpoints(block as CodeBlock, out savesetpointbuffer);
				UISPPOnOffWce m = new UISPPOnOffWce((POnOffBlockWce)block);
				result = m.ShowDialog(this);
			}

			// Only reached with OK from one of the dialogs above; the buffer written is the one
			// the dialog edited in place.
			if (result == DialogResult.OK)
			{
				if (MessageBox.Show(this,App.Resources.GetString("QUESTION_WRITESP"),App.Resources.GetString("CAPTION_WRITESP"),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
				{
					try
					{
						App.Channel.WriteRam(Program.PLC.Code, ((CodeBlock)block).SetpointAddress, ((CodeBlock)block).PrimitiveModule.DefaultSetpointBuffer);
						MessageBox.Show(this,App.Resources.GetString("STRING_WRITESPOK"),App.Resources.GetString("CAPTION_WRITESP"),MessageBoxButtons.OK,MessageBoxIcon.Information);
					}
					catch
					{
						MessageBox.Show(this,App.Resources.GetString("STRING_CANNOTWRITESP"),App.Resources.GetString("CAPTION_WRITESP"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}

				}
			}
			// Restores the defaults saved before the read, so the values read from the
			// controller do not stay as the block's defaults. This runs whatever the dialog
			// result and only when the lengths still match.
			if(savesetpointbuffer!=null && savesetpointbuffer.Length==((CodeBlock)block).PrimitiveModule.DefaultSetpointBuffer.Length)
			{
				Array.Copy(savesetpointbuffer,((CodeBlock)block).PrimitiveModule.DefaultSetpointBuffer,savesetpointbuffer.Length);
			}
		}

		/// <summary>
		/// Reads the block's setpoint area from the controller. On success, copysetpointbuffer
		/// receives the previous defaults and DefaultSetpointBuffer is overwritten with the
		/// controller values. On a failed read or an exception, the user is told and
		/// copysetpointbuffer stays null, so the caller restores nothing.
		/// </summary>
		private void ReadSetpoints(CodeBlock block, out byte[] copysetpointbuffer)
		{
			copysetpointbuffer = null;
			try
			{
				// The read length is the default buffer's length, so both copies below move
				// exactly that many bytes.
				byte[] buffer = new byte[block.PrimitiveModule.DefaultSetpointBuffer.Length];
				if(App.Channel.ReadMemory(Program.PLC.Code, block.SetpointAddress, block.PrimitiveModule.DefaultSetpointBuffer.Length, ref buffer))
				{
					copysetpointbuffer = new byte[block.PrimitiveModule.DefaultSetpointBuffer.Length];
					Array.Copy(block.PrimitiveModule.DefaultSetpointBuffer,copysetpointbuffer,copysetpointbuffer.Length);
					Array.Copy(buffer, block.PrimitiveModule.DefaultSetpointBuffer, copysetpointbuffer.Length);
				}
				else
				{
					MessageBox.Show(this, App.Resources.GetString("STRING_CANNOTREADSP"), App.Resources.GetString("CAPTION_READSP"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			catch
			{
				MessageBox.Show(this,App.Resources.GetString("STRING_CANNOTREADSP"),App.Resources.GetString("CAPTION_READSP"),MessageBoxButtons.OK,MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// scrive a chi tocca la finestra apposita
		/// </summary>
		private void ShowWindowCodeBlock (Block block) 
		{
			// Opens the configuration dialog for the clicked block's type and then recalculates
			// the selection rectangles, because the edit may change the block's size. The first
			// matching type test wins, so if one block class derives from another, the order of
			// the tests decides which dialog opens. Blocks that match no test open nothing.
			if(block is LogicGateBlock)
			{
				UILogicGate m = new UILogicGate((LogicGateBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is TimerBlock)
			{
				UITimer m = new UITimer((TimerBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is EnthalpyBlock)
			{
				UIEnthalpy m = new UIEnthalpy((EnthalpyBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CreateStructureBlock)
			{
				UIPopulator m = new UIPopulator((CreateStructureBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if (block is SplitStructureBlock)
			{
				UIPopulator m = new UIPopulator((SplitStructureBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
				
			if(block is CreateStructureBlockc)
			{
				UIPopulatorc m = new UIPopulatorc((CreateStructureBlockc)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if (block is SplitStructureBlockc)
			{
				UIPopulatorc m = new UIPopulatorc((SplitStructureBlockc)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MessageRemoteBoardBlock)
			{
				UIMessageGPanel m = new UIMessageGPanel((MessageRemoteBoardBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MessageBlock)
			{
				UIMessage m = new UIMessage((MessageBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			// Byte split and byte create blocks share the generic dialog and differ only by its
			// caption.
			if(block is SplitByteBlock)
			{
				var uibase = new UICodeBlockBase(block, m_program);
				uibase.Text = "Split";
				uibase.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FlipFlopBlock)
			{
				var ui = new UIFlipFlop((FlipFlopBlock)block, m_program);
				ui.Text = "Flip Flop";
				ui.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CreateByteBlock)
			{
				var uibase = new UICodeBlockBase(block, m_program);
				uibase.Text = "Create";
				uibase.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MoveDataBlock)
			{
				UIMoveData m = new UIMoveData((MoveDataBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is SampleAndHoldBlockSA)
			{
				UISampleHoldSA m = new UISampleHoldSA((SampleAndHoldBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MoveDataBlockSA)
			{
				UIMoveDataSA m = new UIMoveDataSA((MoveDataBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is SampleAndHoldBlock)
			{
				UISampleHold m = new UISampleHold((SampleAndHoldBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MoveData1Block)
			{
				UIMoveData1 m = new UIMoveData1((MoveData1Block)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is POnOffBlock)
			{
				UIPOnOff m = new UIPOnOff((POnOffBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is POnOffBlockSA)
			{
				UIPOnOffSA m = new UIPOnOffSA((POnOffBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is POnOffBlockC)
			{
				UIPOnOffCompact m = new UIPOnOffCompact((POnOffBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is DataLoggerBlock)
			{
				UI.UIDataLogger m = new UI.UIDataLogger((DataLoggerBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}			
			if(block is CounterBlock)
			{
				UICounter m = new UICounter((CounterBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CounterBlockWce)
			{
				UICounterWce m = new UICounterWce((CounterBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Counter16BlockSA)
			{
				UICounter16SA m = new UICounter16SA((Counter16BlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is XExchangeIOBlock)
			{
				UIExchangeIO m = new UIExchangeIO((XExchangeIOBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is IOBlock)
			{
				UIIO m = new UIIO((IOBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}			
			if(block is Math2ArgsBlock)
			{
				UIMath2Args m = new UIMath2Args((Math2ArgsBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Math2ArgsBlockSA)
			{
				UIMath2ArgsSA m = new UIMath2ArgsSA((Math2ArgsBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Math2ArgsBlockC)
			{
				UIMath2ArgsC m = new UIMath2ArgsC((Math2ArgsBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Conv3PBlock)
			{
				UIConv3P m = new UIConv3P((Conv3PBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}			
			if(block is Conv3PBlockSA)
			{
				UIConv3PSA m = new UIConv3PSA((Conv3PBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Conv3PBlockC)
			{
				UIConv3PC m = new UIConv3PC((Conv3PBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PromoterBlock)
			{
				UIPromoter m = new UIPromoter((PromoterBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PromoterBlockSA)
			{
				UIPromoterSA m = new UIPromoterSA((PromoterBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PromoterBlockC)
			{
				UIPromoterC m = new UIPromoterC((PromoterBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is AnalogSwitchBlock)
			{
				UIAnalogSwitch m = new UIAnalogSwitch((AnalogSwitchBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MultiplexerBlockSA)
			{
				UIMultiplexerSA m = new UIMultiplexerSA((MultiplexerBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is TimerBlockC)
			{
				UITimerC m = new UITimerC((TimerBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is TimeCounterC)
			{
				UITimeCounterC m = new UITimeCounterC((TimeCounterC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}						
			if(block is SampleAndHoldBlockC)
			{
				UISampleHoldC m = new UISampleHoldC((SampleAndHoldBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ComMasterC)
			{
				UIMasterC m = new UIMasterC((ComMasterC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ComSlaveC)
			{
				UISlaveC m = new UISlaveC((ComSlaveC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is MoveDataBlockC)
			{
				UIMoveDataC m = new UIMoveDataC((MoveDataBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FlipFlopBlockC)
			{
				var ui = new UIFlipFlopC((FlipFlopBlockC)block, m_program);
				ui.Text = "Flip Flop";
				ui.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if (block is SlicerBlockc)
			{
				UISlicerC m = new UISlicerC((SlicerBlockc)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}

			if (block is SlicerBlockSA)
			{
				UISlicerSA m = new UISlicerSA((SlicerBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}

			if(block is AnalogSwitchBlockSA)
			{
				UIAnalogSwitchSA m = new UIAnalogSwitchSA((AnalogSwitchBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is AnalogSwitchBlockC)
			{
				UIAnalogSwitchC m = new UIAnalogSwitchC((AnalogSwitchBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is SharedVariableBlock)
			{
				UIVariable m = new UIVariable((SharedVariableBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is VariableBlock)
			{
				UIVariable m = new UIVariable((VariableBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ComparerBlock)
			{
				UIComparerBlock m = new UIComparerBlock((ComparerBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ComparerBlockSA)
			{
				UIComparerBlockSA m = new UIComparerBlockSA((ComparerBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}		
			if(block is MultiplexerBlockC)
			{
				UIMultiplexerC m = new UIMultiplexerC((MultiplexerBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ComparerBlockc)
			{
				UIComparerBlockC m = new UIComparerBlockC((ComparerBlockc)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is InserterBlock)
			{
				UIInserter m = new UIInserter((InserterBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is InserterBlockSA)
			{
				UIInserterSA m = new UIInserterSA((InserterBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is InserterBlockc)
			{
				UIInserterC m = new UIInserterC((InserterBlockc)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}			
			if(block is Counter16BlockC)
			{
				UICounter16C m = new UICounter16C((Counter16BlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CompensatorBlock)
			{
				UICompensator m = new UICompensator((CompensatorBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CompensatorBlockC)
			{
				UICompensatorC m = new UICompensatorC((CompensatorBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CompensatorBlockSA)
			{
				UICompensatorSA m = new UICompensatorSA((CompensatorBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ScreenClockBlock)
			{
				UISAScreenClock m = new UISAScreenClock((ScreenClockBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Screen1Block)
			{
				UISAScreen1 m = new UISAScreen1((Screen1Block)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Screen2Block)
			{
				UISAScreen2 m = new UISAScreen2((Screen2Block)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PIDBlock)
			{
				UIPID m = new UIPID((PIDBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PIDBlockSA)
			{
				UIPIDSA m = new UIPIDSA((PIDBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PIDBlockC)
			{
				UIPIDC m = new UIPIDC((PIDBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PWMBlock)
			{
				UIPWM m = new UIPWM((PWMBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PWMBlockSA)
			{
				UIPWMSA m = new UIPWMSA((PWMBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PWMBlockC)
			{
				UIPWMC m = new UIPWMC((PWMBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ROnOffBlock)
			{
				UIROnOff m = new UIROnOff((ROnOffBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ROnOffBlockSA)
			{
				UIROnOffSA m = new UIROnOffSA((ROnOffBlockSA)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ROnOffBlockC)
			{
				UIROnOffC m = new UIROnOffC((ROnOffBlockC)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PropertyAddressBlock)
			{
				UIProperty m = new UIProperty((PropertyAddressBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FixedCustomAddressBlock)
			{
				UIFixedAddress m = new UIFixedAddress((FixedCustomAddressBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CompensatorBlockWce)
			{
				UICompensatorWce m = new UICompensatorWce((CompensatorBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Math2ArgsBlockWce)
			{
				UIMath2ArgsWce m = new UIMath2ArgsWce((Math2ArgsBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PromoterBlockWce)
			{
				UIPromoterWce m = new UIPromoterWce((PromoterBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is AnalogSwitchBlockWce)
			{
				UIAnalogSwitchWce m = new UIAnalogSwitchWce((AnalogSwitchBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ROnOffBlockWce)
			{
				UIROnOffWce m = new UIROnOffWce((ROnOffBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;

			}
			if(block is ComparerBlockWce)
			{
				UIComparerBlockWce m = new UIComparerBlockWce((ComparerBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is LogicGateBlockWce)
			{
				UILogicGateWce m = new UILogicGateWce((LogicGateBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PIDBlockWce)
			{
				UIPIDWce m = new UIPIDWce((PIDBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is PWMBlockWce)
			{
				UIPWMWce m = new UIPWMWce((PWMBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is RampBlockWce)
			{
				UIRampWce m = new UIRampWce((RampBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CreateStructureBlockWce)
			{
				UIPopulatorWce m = new UIPopulatorWce((CreateStructureBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if (block is SplitStructureBlockWce)
			{
				UIPopulatorWce m = new UIPopulatorWce((SplitStructureBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CreateDataBlockWce)
			{
				UIPopulator2Wce m = new UIPopulator2Wce((CreateDataBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if (block is SplitDataBlockWce)
			{
				UIPopulator2Wce m = new UIPopulator2Wce((SplitDataBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is CreateByteBlockWce)
			{
				var uibase = new UICodeBlockBase(block, m_program);
				uibase.Text = "Create";
				uibase.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is SplitByteBlockWce)
			{
				var uibase = new UICodeBlockBase(block, m_program);
				uibase.Text = "Split";
				uibase.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is POnOffBlockWce)
			{
				UIPOnOffWce m = new UIPOnOffWce((POnOffBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is TimerBlockWce)
			{
				UITimerWce m = new UITimerWce((TimerBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FrequencyCounterBlockWce)
			{
				UIFrequencyCounterWce m = new UIFrequencyCounterWce((FrequencyCounterBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is Conv3PBlockWce)
			{
				UIConv3PWce m = new UIConv3PWce((Conv3PBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ModbusMasterBlockWce)
			{
				UIModbusMasterWce m = new UIModbusMasterWce((ModbusMasterBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FancoilPanel01Wce)
			{
				UIFancoil01Wce m = new UIFancoil01Wce((FancoilPanel01Wce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is ScenarioBlockWce)
			{
				UIScenarioBlockWce m = new UIScenarioBlockWce((ScenarioBlockWce)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}
			if(block is FixedAddressBlock)
			{
				UIFixedAddressConst m = new UIFixedAddressConst((FixedAddressBlock)block, m_program);
				m.ShowDialog(this);
				UpdateSelectionRectangle();
				return;
			}

			
		}

		/// <summary>
		/// Edits a text cell, then reselects it on the current tab so the selection frame follows
		/// the edited text. This handler is only attached to tab canvases.
		/// </summary>
		private void newfbd_ClickOnTextCell(FBD.ClickOnTextCellArgs e)
		{
			UIText uit = new UIText(e.TextCell);
			uit.ShowDialog(this);
			// Lets the closed dialog's area repaint before the selection is rebuilt.
			Application.DoEvents();
			((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).ClearSelection();
			((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).Invalidate();
			((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).AddToSelected(e.TextCell);
			((FBD)tabs.TabPages[tabs.SelectedIndex].Controls[0]).Invalidate();	
		}

		/// <summary>
		/// Click su un blocco del diagramma
		/// </summary>
		private void newfbd_ClickOnBlock(FBD.ClickOnBlockArgs e)
		{
			// Outside debug mode, a code block with a sub-diagram opens that diagram in a child
			// window, or brings an already open one to front. Other blocks open their
			// configuration dialog. In debug mode, data loggers open their run-time settings and
			// plain code blocks open the setpoint dialog.
			Block block = e.Block;
			if(!((MainForm)ParentForm).DebugMode)
			{
				if(block is CodeBlock)
				{
					if(((CodeBlock)block).SubDiagram==null)
					{
						ShowWindowCodeBlock(block);
					}
					else
					{
						// A sub-diagram is opened only once: an existing child form showing the
						// same Diagram object is activated instead.
						bool found=false;
						foreach(UIFBDProgram form in m_subdiagramforms)
						{
							if(form.m_diagram == ((CodeBlock)block).SubDiagram)
							{
								found=true;
								form.Activate();
								break;
							}
						}
						if(!found)
						{
							// Child title is the parent title plus the block name, separated by a
							// dash.
							string newtitle = Text+"-"+((CodeBlock)block).Name;
							UIFBDProgram newform = new UIFBDProgram(((CodeBlock)block).SubDiagram,newtitle,m_program);
							m_subdiagramforms.Add(newform);
							newform.Closed+=new EventHandler(form_Closed);
							newform.MdiParent = this.ParentForm;
							newform.Show();
						}
					}
				}
				else
				{
					ShowWindowCodeBlock(block);
				}
	
			}
			// In debug mode visualizza la finestra di configurazione solo per il datalogger
			else
			{
				if(block is DataLoggerBlock)
				{
					UISetDataLogger m = new UISetDataLogger(Plc, (DataLoggerBlock)block, Program);
					m.ShowDialog();
					return;
				}

				if(block is CodeBlock && ((CodeBlock)block).SubDiagram == null)
				{
					ShowWindowSPBlock(block);
				}

			}
		}

		/// <summary>
		/// imposta il compatible source alla risorsa attuale
		/// </summary>
		private void newfbd_CopyBlock(FBD.CopyBlockEventArgs e)
		{
			// Stamps copied blocks with this controller's compatibility tag so
			// newfbd_CheckDropBlock can reject pastes from incompatible controllers.
			e.CompatibleCopySource = Plc.GetCompatibleSource();
		}

		/// <summary>
		/// controlla se le risorse sono compatibili per l'incolla
		/// </summary>
		private void newfbd_CheckDropBlock(FBD.CheckDropBlockEventArgs e)
		{
			// A paste is refused when this program's controller is not the project's current
			// controller, and also when the copied data carries a different compatibility tag.
			// Either case sets Cancel.
			if(m_program.PLC != null && m_program.PLC != App.CurrentProject.CurrentPLC)
			{
				System.Windows.Forms.MessageBox.Show(string.Format("Attenzione si sta inserendo una variabile o un modulo di programma di un DDC ({0}) su un programma di un'altro DDC ({1}). Aprire il programma corretto e riprovare.", App.CurrentProject.CurrentPLC.Name, m_program.PLC.Name), "Risorsa non compatibile");
				e.Cancel = true;
			}

			// Drops with no recorded source are allowed, as long as the controller test above
			// passed.
			if(e.CompatibleCopySource != null)
			{
				if(e.CompatibleCopySource != Plc.GetCompatibleSource())
				{
					e.Cancel = true;
				}
			}
		}

		/// <summary>
		/// incolla i blocchi
		/// </summary>
		private void newfbd_DropBlock(EventArgs e, ArrayList dropblocks, object param1, object param2)
		{
			// setta il flag settings changed di App.CurrentDoc
			App.CurrentProject.Changed=true;

			// Controlla se ci sono delle variabili da impostare sui blocchi
			foreach(Block b in dropblocks)
			{	
				// For each pasted block, this handler aligns cycles with the diagram, reattaches
				// variables by name, gives name placeholders ending in '?' a free number, clears
				// memory addresses and assigns a new unique ID. It then offers the variable wizard
				// and maps pasted structure types onto project structures.
				StringCollection allnames = new StringCollection();

				// i cicli del blocco seguono quelli del diagramma
				if(b is CodeBlock && !(b is PIDBlockSA) && !(b is ROnOffBlockSA) && !(b is PIDBlockWce) && !(b is ROnOffBlockWce))
				{
					((CodeBlock)b).Cycles = b.Diagram.Cycles;
				}

				// Shared variable blocks are left as they are; other variable and exchange blocks
				// are rebound by name and reset when the name is unknown or the pin type differs.
				if(!(b is SharedVariableBlock))
				{

					if(b is XExchangeIOTXBlock)
					{
						XExchangeIOBlock exchangeioblock = (XExchangeIOBlock)b;														        
						XExchangeIOVariable vio = null;
						// TX exchange variables are looked up on Wce and Compact controllers; on
						// any other controller vio stays null and the block is reset.
						if(this.Program.PLC is DDCWce)
						{
							vio= (this.Program.PLC as DDCWce).GetVariableTXByName(exchangeioblock.Name);
						}
						if(this.Program.PLC is DDCCompact)
						{							
							vio = (this.Program.PLC as DDCCompact).GetVariableTXByName(exchangeioblock.Name);
						}
						if(vio==null)
						{
							exchangeioblock.ResetVariable();
						}
						else
						{
							if(vio.Type!=((Pin)exchangeioblock.Pins[0]).Type)
							{
								exchangeioblock.ResetVariable();
							}
						}
					}
					else if (b is XExchangeIORXBlock)
					{
						XExchangeIOBlock exchangeioblock = (XExchangeIOBlock)b;											
						XExchangeIOVariable vio = null;
						if(this.Program.PLC is DDCWce)
						{							
							vio= (this.Program.PLC as DDCWce).GetVariableRXByName(exchangeioblock.Name);
						}
						if(this.Program.PLC is DDCCompact)
						{							
							vio = (this.Program.PLC as DDCCompact).GetVariableRXByName(exchangeioblock.Name);
						}
						if(vio==null)
						{
							exchangeioblock.ResetVariable();
						}
						else
						{
							if(vio.Type!=((Pin)exchangeioblock.Pins[0]).Type)
							{
								exchangeioblock.ResetVariable();
							}
						}
					}
					else if(b is VariableBlock)
					{
						VariableBlock variableiio = (VariableBlock)b;					
						// Local variable blocks are resolved against the program's variables,
						// others against the controller's.
						if(variableiio.Local)
						{
							Variable v = this.Program.GetVariableByName(variableiio.Name);
							if(v==null)
							{
								variableiio.ResetVariable();
							}
							else
							{
								if(v.Type!=((Pin)variableiio.Pins[0]).Type)
								{
									variableiio.ResetVariable();
								}
							}
						}
						else
						{
							Variable v = this.Program.PLC.GetVariableByName(variableiio.Name);
							if(v==null)
							{
								variableiio.ResetVariable();
							}
							else
							{
								if(v.Type!=((Pin)variableiio.Pins[0]).Type)
								{
									variableiio.ResetVariable();
								}
							}
						}
					}
				}
				// Names of all code and message blocks in scope are gathered: every diagram for a
				// program form, only this diagram for a sub-diagram form.
				if(!m_editSubDiagram)
				{
					foreach(Diagram diagram in m_program.Diagrams )
					{
						foreach(Block block in diagram.Blocks)
						{
							if(block is CodeBlock)
							{
								allnames.Add(block.Name);
							}
							if (block is MessageBlock)
							{
								allnames.Add(block.Name);
							}
						}
					}
				}
				else
				{
					foreach(Block block in m_diagram.Blocks)
					{
						if(block is CodeBlock)
						{
							allnames.Add(block.Name);
						}
						if (block is MessageBlock)
						{
							allnames.Add(block.Name);
						}
					}
				}

				// generatore di nomi univoci
				for(int i = 0; i<allnames.Count; i++)
				{
					string checkstring = allnames[i];
					int len = checkstring.Length;
					if(checkstring[len-1]=='?')
					{
						string sub = checkstring.Substring(0, len-1);
						int num;
						for(num = 1; num<= Int32.MaxValue; num++)
						{
							bool found = false;
							for(int j = 0; j< allnames.Count; j++)
							{
								string currentname = allnames[j];
								int dif = currentname.Length - sub.Length;
								if(dif>0 && currentname.Length-dif<currentname.Length)
								{ 
									if((checkstring != currentname) && (currentname.Length<=len+dif-1) && (currentname.Substring(0, currentname.Length-dif) == sub))
									{
										try
										{
											// Suffixes that are not numbers make Parse throw; the
											// empty catch treats those names as not matching.
											if( Int32.Parse(currentname.Substring(sub.Length, dif))==num)
											{
												found = true;
												break;
											}
										}
										catch{}
									}
								}
							}
							if(!found)
							{
								break;
							}
						}
						allnames[i]=sub+num.ToString();
					}
				}

				// Names are written back by walking the blocks in the same order used to collect
				// them, so position count lines up with allnames.
				int count=0;
				
				// inserisci il nome calcolato nel blocco
				if(!m_editSubDiagram)
				{
					foreach(Diagram diagram in m_program.Diagrams )
					{
						foreach(Block block in diagram.Blocks)
						{
							if(block is CodeBlock || block is MessageBlock)
							{
								block.Name = allnames[count];
								count++;
							}
						}
					}
				}
				else
				{
					
					foreach(Block block in m_diagram.Blocks)
					{
						if(block is CodeBlock || block is MessageBlock)
						{
							block.Name = allnames[count];
							count++;
						}
					}
				}
				// The pasted code block loses its primitive module state, its setpoint address
				// and, for Wce blocks, its work buffer address, so it does not keep the memory of
				// the block it was copied from.
				if(b is CodeBlock)
				{
					((CodeBlock)b).PrimitiveModule.Reset();
					if(b is CodeBlockWce)
					{
						(b as CodeBlock).PrimitiveModule.WBBufferAddressRef = 0;
					}
					((CodeBlock)b).SetpointAddress = 0;
				}

				// assegna l'id univoco, riferito all'allocator
				b.UniqueID = Program.PLC.GetNewUniqueID();

			}

			// finestra per inserimento variabili interne
			List<VariableBlock> withvariables = new List<VariableBlock>();
			// copia in una lista di appoggio tutti gli ios		
			foreach(Block b in dropblocks)
			{
				if(b is IOBlock)
				{
					withvariables.Add((VariableBlock)b);
				}
				else if(b is VariableBlock)
				{
					withvariables.Add((VariableBlock)b);
				}
			}

			// The wizard is skipped when AvoidWizardWindow is set or when the only variable block
			// dropped is a shared variable block. param1 and param2 are passed to it as lists.
			if(withvariables.Count>0 && !AvoidWizardWindow)
			{
				if(withvariables.Count!=1 || !(withvariables[0] is SharedVariableBlock))
				{
					UIModifyDiagramVariables um = new UIModifyDiagramVariables(withvariables, Program, (ArrayList)param1, (ArrayList)param2);
					um.ShowDialog();
				}	
			}

			AvoidWizardWindow = false;

			#region Conversione strutture
			// verifica se ci sono delle strutture incollate
			if(param2!=null)
			{
				// Each struct-typed pin whose structure name matches a pasted structure is pointed
				// at a compatible project structure. If the project has none, the pasted structure
				// itself is added to the project.
				ArrayList importstructures = (ArrayList)param2;
				foreach(Block b in dropblocks)
				{
					foreach(Pin p in b.Pins)
					{
						if((p.Type & Pin.Types.STRUCT) == Pin.Types.STRUCT)
						{
							StructType sel = null;
							foreach(StructType st in importstructures )
							{
								if(st.Name==p.StructureName)
								{
									// verifica sotto-strutture compatibili
									sel = App.CurrentProject.GetCompatibleStructure(st);
									if(sel == null)
									{
										sel = st;
										App.CurrentProject.Structures.Add(sel);
									}
									p.StructureName = sel.Name;
								}
							}
						}
					}
				}
			}
			#endregion
			// After a paste the form returns to Move mode and the one-shot wizard switch is
			// cleared again.
			Operation = FBD.Operations.Move;
			AvoidWizardWindow = false;
		}

		/// <summary>
		/// visualizza i menu del visualizzatore grafico
		/// </summary>
		private void fbd_BeforeMenuShow(object sender,FBD.BeforeMenuShowArgs e)
		{
			// Adds block-specific entries to the canvas context menu. The clicked object is stored
			// in m_beforeMenuShowObject for the click handlers below. Editing entries appear only
			// when the form is not in debug mode, while watch and graph entries need the
			// controller to be debugging.
			GraphicMenuItem mnuItemSep;
			if(!m_debugmode)
			{
				if (e.Drawable is CodeBlock)
				{
					CodeBlock blocc = (CodeBlock)e.Drawable;
					if (blocc.HasProperties())
						{
						mnuItemSep = new GraphicMenuItem("-", null, e.Font);
						mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
						mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
						e.MenusToAdd.Add(mnuItemSep);

						m_beforeMenuShowFBD = (FBD)sender;
						m_beforeMenuShowObject = (CodeBlock)e.Drawable;
						GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_ADDPROPERTY"), null, e.Font);
						mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
						mnuItem.BackgroudColorRight = e.BackgroudColorRight;
						e.MenusToAdd.Add(mnuItem);
						mnuItem.Click+=new EventHandler(mnuProperty_Click);
					}
				}
				if (e.Drawable is CodeBlock)
				{
					// The execution-order entry is offered only when the program's CompilerReorder
					// equals 3.
					if (m_program.CompilerReorder == 3)
					{
						CodeBlock blocc = (CodeBlock)e.Drawable;
						m_beforeMenuShowObject = (CodeBlock)e.Drawable;
						mnuItemSep = new GraphicMenuItem("-", null, e.Font);
						mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
						mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
						e.MenusToAdd.Add(mnuItemSep);
						GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_EXECORDER"), null, e.Font);
						mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
						mnuItem.BackgroudColorRight = e.BackgroudColorRight;
						e.MenusToAdd.Add(mnuItem);
						mnuItem.Click+=new EventHandler(mnuExecOrder_Click);
					}
				}
				if (e.Drawable is PropertyAddressBlock)
				{
					PropertyAddressBlock prop = (PropertyAddressBlock)e.Drawable;
					m_beforeMenuShowObject = prop;
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem;
					if(prop.IsWrite())
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_PROPERTYCHANGEDIRECTIONREAD"), null, e.Font);						
					}
					else
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_PROPERTYCHANGEDIRECTIONWRITE"), null, e.Font);
					}
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					// Direction can only be toggled while the property pin is unconnected;
					// otherwise the item is shown disabled.
					mnuItem.Enabled = !((Pin)prop.Pins[0]).Connected;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(ChangePropertyDirection_Click);
				}
				if (e.Drawable is PIDBlock)
				{
					m_beforeMenuShowObject = e.Drawable;
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_PIDTUNING"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click += new EventHandler(mnuPIDTuning_Click);
				}
			}
			if (e.Drawable is XIOBlock)
			{
				IOBlock blocc = (IOBlock)e.Drawable;
				// Unconnected INT and UINT I/O pins can be switched between the signed and
				// unsigned 16-bit type.
				if(((Pin)blocc.Pins[0]).Type == Pin.Types.INT && !((Pin)blocc.Pins[0]).Connected)
				{
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_CHANGETOUNSIGNED"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(mnuChangeToUnsigned_Click);
				}
				if(((Pin)blocc.Pins[0]).Type == Pin.Types.UINT && !((Pin)blocc.Pins[0]).Connected)
				{
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_CHANGETOSIGNED"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(mnuChangeToSigned_Click);
				}
			}				
			if (e.Drawable is VariableBlock)
			{
				VariableBlock blocc = (VariableBlock)e.Drawable;
				Variable v;
				// Shared variable blocks resolve through the project by ID; other variable blocks
				// resolve through this program.
				if (e.Drawable is SharedVariableBlock)
					v = Program.PLC.Project.GetSharedVariableByID((e.Drawable as SharedVariableBlock).VariableID);
				else
					v = blocc.GetVariable(m_program);
				m_beforeMenuShowObject = blocc;
				if(Program.PLC.Debugging)
				{
					GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_ADDWATCH"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(mnuAddWatch_Click);

					// altre opzioni
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_ADDTOGRAPH"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(mnu_Click);
				}
				// Read-only variables, and shared variables owned by another controller, get no
				// direction item; the early return leaves only the debug entries added above.
				if(v != null)
				{
					if(!v.Writeable)
					{
						return;
					}
				}
				if(v != null)
				{
					if(v.Writeable)
					{
						if((e.Drawable is SharedVariableBlock) && ((v as SharedMemoryVariable).Source != Program.PLC.Code))
						{
							return;
						}
					}
				}
				if(!m_debugmode)
				{
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem;
					if(blocc.IsWrite())
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_VARCHANGEDIRECTIONREAD"), null, e.Font);						
					}
					else
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_VARCHANGEDIRECTIONWRITE"), null, e.Font);
					}
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					mnuItem.Enabled = !((Pin)blocc.Pins[0]).Connected;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(ChangeDirection_Click);
				}
			}
			if (e.Drawable is FixedAddressBlock)
			{
				FixedAddressBlock blocc = (FixedAddressBlock)e.Drawable;
				m_beforeMenuShowObject = blocc;
				if(Program.PLC.Debugging)
				{
					GraphicMenuItem mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_ADDWATCH"), null, e.Font);
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(mnuAddWatch_Click);
				}
				if(!m_debugmode)
				{
					mnuItemSep = new GraphicMenuItem("-", null, e.Font);
					mnuItemSep.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItemSep.BackgroudColorRight = e.BackgroudColorRight;
					e.MenusToAdd.Add(mnuItemSep);
					GraphicMenuItem mnuItem;
					if(blocc.IsWrite())
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_VARCHANGEDIRECTIONREAD"), null, e.Font);						
					}
					else
					{
						mnuItem = new GraphicMenuItem(App.Resources.GetString("MENU_BLOCK_VARCHANGEDIRECTIONWRITE"), null, e.Font);
					}
					mnuItem.BackgroudColorLeft = e.BackgroudColorLeft;
					mnuItem.BackgroudColorRight = e.BackgroudColorRight;
					mnuItem.Enabled = !((Pin)blocc.Pins[0]).Connected;
					e.MenusToAdd.Add(mnuItem);
					mnuItem.Click+=new EventHandler(ChangeDirection_Click);
				}
			}
		}

		/// <summary>
		/// Makes an I/O block's pin signed 16-bit and updates the matching controller variable, if
		/// any, to the range -32768..32767. The stored target is then cleared.
		/// </summary>
		private void mnuChangeToSigned_Click(object sender,EventArgs e)
		{
			if(m_beforeMenuShowObject is IOBlock)
			{
				((Pin)((IOBlock)m_beforeMenuShowObject).Pins[0]).Type = Pin.Types.INT;
				Variable v = Plc.GetVariableByName(((IOBlock)m_beforeMenuShowObject).Name);
				if (v != null)
				{
					v.Type = Pin.Types.INT;
					v.MinValue = -32768;
					v.MaxValue = 32767;
				}
			}
			UpdateSelectionRectangle();
			Invalidate();
			m_beforeMenuShowObject = null;
		}

		/// <summary>
		/// Unsigned counterpart: the pin becomes UINT and the variable range 0..65535.
		/// </summary>
		private void mnuChangeToUnsigned_Click(object sender,EventArgs e)
		{
			if(m_beforeMenuShowObject is IOBlock)
			{
				((Pin)((IOBlock)m_beforeMenuShowObject).Pins[0]).Type = Pin.Types.UINT;
				Variable v = Plc.GetVariableByName(((IOBlock)m_beforeMenuShowObject).Name);
				if (v != null)
				{
					v.Type = Pin.Types.UINT;
					v.MinValue = 0;
					v.MaxValue = 65535;
				}
			}
			UpdateSelectionRectangle();
			Invalidate();
			m_beforeMenuShowObject = null;
		}

		/// <summary>
		/// change io direction
		/// </summary>
		private void ChangeDirection_Click(object sender,EventArgs e)
		{
			if(m_beforeMenuShowObject is VariableBlock)
			{
				((VariableBlock)m_beforeMenuShowObject).Change();
			}
			else if(m_beforeMenuShowObject is FixedAddressBlock)
			{
				((FixedAddressBlock)m_beforeMenuShowObject).Change();
			}
			UpdateSelectionRectangle();
			Invalidate();
			m_beforeMenuShowObject = null;
		}

		#region Grafica
		/// <summary>
		/// Recomputes the selection frame of every canvas inside a tab page. The canvas of a
		/// sub-diagram form sits outside the tab control and is not reached.
		/// </summary>
		public void UpdateSelectionRectangle()
		{
			foreach(Control c in Controls)
				if (c is TabControl)
					foreach(Object o in ((TabControl)c).TabPages)
						foreach(Control fc in ((TabPage)o).Controls)
							if (fc is FBD)
								((FBD)fc).CalculateSelectionRectangle();
		}

		/// <summary>
		/// Toggles the direction of the property block stored by fbd_BeforeMenuShow.
		/// </summary>
		private void ChangePropertyDirection_Click(object sender,EventArgs e)
		{
			((PropertyAddressBlock)m_beforeMenuShowObject).Change();
			Invalidate();
			m_beforeMenuShowObject = null;
		}

		/// <summary>
		/// Drops a closed child sub-diagram form from the list, so a later click on its block opens
		/// a new one.
		/// </summary>
		private void form_Closed(object sender, EventArgs e)
		{
			m_subdiagramforms.Remove(sender);
		}
		#endregion

		/// <summary>
		/// Aggiorna il valore delle coordinate all'interno de visualizzatore grafico
		/// </summary>
		private void newfbd_CoordinateChange(MouseEventArgs e)
		{
			((MainForm)ParentForm).stbCoordinate.Text = string.Format("{0},{1}",e.X,e.Y);
		}

		/// <summary>
		/// Aggiunge la variabile alla lista degli watches
		/// </summary>
		private void mnuAddWatch_Click(object sender, EventArgs e)
		{
			// A watch is added only for a variable pin that is both allocated and connected;
			// scaling, units and texts come from the bound variable.
			if(m_beforeMenuShowObject is VariableBlock)
			{
				VariableBlock block = (VariableBlock)m_beforeMenuShowObject;
				Variable v = block.GetVariable(m_program);
				Pin blockpin = (Pin)block.Pins[0];
				if(blockpin.Allocated && blockpin.Connected)
				{
					((MainForm)ParentForm).AddWatch(this.Program.PLC,new Watch(block.Name,block.Remark,blockpin.Address,blockpin.AbsoluteAddress,blockpin.Bit,blockpin.Type,v.MemoryType == Variable.MemoryTypes.ROM, v.Formula, v.InvFormula, v.EU, v.Format, v.OneText, v.ZeroText, block.GetByteLen(blockpin)));
					if(Program.PLC.Debugging)
					{
						((MainForm)ParentForm).FillWatches(Program.PLC);
					}
				}
			}
			// Fixed-address blocks have no variable, so the watch gets "-" as address and empty
			// formulas, units and texts.
			if(m_beforeMenuShowObject is FixedAddressBlock)
			{
				FixedAddressBlock block = (FixedAddressBlock)m_beforeMenuShowObject;
				Pin blockpin = (Pin)block.Pins[0];
				((MainForm)ParentForm).AddWatch(this.Program.PLC,new Watch(block.Name,block.Remark,"-",blockpin.AbsoluteAddress,blockpin.Bit,blockpin.Type,false, "", "", "", "", "", "", block.GetByteLen(blockpin)));
				if(Program.PLC.Debugging)
				{
					((MainForm)ParentForm).FillWatches(Program.PLC);
				}
			}
		}

		/// <summary>
		/// Aggiunge una nuova proeprieta ad un blocco codice
		/// </summary>
		private void mnuProperty_Click(object sender, EventArgs e)
		{
			// Creates a property block for the first property the code block reports, places it on
			// the block's location in the same diagram and selects it on the canvas that opened
			// the menu.
			CodeBlock block = (CodeBlock)m_beforeMenuShowObject;
			PropertyAddressBlock prop = PropertyAddressBlock.CreateLibrary();
			ArrayList properties = block.GetProperties();
			prop.Fill((Property)properties[0], block);
			prop.Location = block.Location;
			block.Diagram.AddBlock(prop);
			m_beforeMenuShowFBD.ClearSelection();
			m_beforeMenuShowFBD.AddToSelected(prop);
		}

		/// <summary>
		/// definisce l'ordine di esecuzione del programma
		/// </summary>
		private void mnuExecOrder_Click(object sender, EventArgs e)
		{
			// Opens the execution-order editor for the code block stored by the context menu.
			UIExeCode uiexecode = new UIExeCode((CodeBlock)m_beforeMenuShowObject);
			uiexecode.ShowDialog();
		}

		/// <summary>
		/// Aggiunge il blocco alla finestra di debug
		/// </summary>
		private void newfbd_SelectNewBlock(FBD.ClickOnBlockArgs e)
		{
			// Selecting a block while the main window is in debug mode adds it to the debug panel
			// for this controller.
			if(((MainForm)ParentForm).DebugMode)
			{
				((MainForm)ParentForm).AddDebugBlock(e.Block, Plc.Code);
			}
		}

		/// <summary>
		/// Pulisce la finestra di debug
		/// </summary>
		private void newfbd_DeselectAllBlocks(EventArgs e)
		{
			if(((MainForm)ParentForm).DebugMode)
			{
				((MainForm)ParentForm).RemoveAllDebugBlocks();
			}
		}

		/// <summary>
		/// Cancella setpointbuffer dell'allocator
		/// </summary>
		private void newfbd_DeleteBlock(FBD.DeleteBlockArgs e)
		{
			// Deleting a code block releases its setpoint-buffer allocation when it has one. Wce
			// blocks also release their work-buffer allocation on the Wce controller.
			if(e.Block is CodeBlock && ((CodeBlock)e.Block).PrimitiveModule.SetpointsBufferLen>0)
			{
				Program.PLC.SetpointsBuffer.Deallocate(((CodeBlock)e.Block).PrimitiveModule.SetpointsBufferAddressRef);
			}
			if(e.Block is CodeBlockWce)
			{
				(Program.PLC as DDCWce).WorkBuffer.Deallocate(((CodeBlockWce)e.Block).PrimitiveModule.WBBufferAddressRef);
			}
			App.CurrentProject.Changed=true;
		}

		/// <summary>
		/// Help online
		/// </summary>
		private void newfbd_HelpOnBlock(FBD.ClickOnBlockArgs e)
		{
			// Opens the block's help topic from the help file set on the help provider.
			System.Windows.Forms.Help.ShowHelp(this, help.HelpNamespace, HelpNavigator.Topic, e.Block.Help1);
		}

		/// <summary>
		/// Sets each diagram's Index to its list position; it must run after any add or remove so
		/// newfbd_UndoMade replaces the right entry.
		/// </summary>
		private void FillIndex()
		{
			int count = 0;
			foreach(object o in m_program.Diagrams )
			{
				((Diagram)o).Index = count;
				count++;
			}
		}

		// aggiungi una pagina di diagramma
		private void m_mnuAddDiagram_Click(object sender, System.EventArgs e)
		{
			// The diagram is added to the program before FillWithDiagram, so the automatic sheet
			// naming also sees the new diagram's current name.
			if(m_program.Diagrams.Count < MAX_DIAGRAMS)
			{
				Diagram newdiagram = new Diagram();
				m_program.Diagrams.Add(newdiagram);
				FillIndex();
				FillWithDiagram(newdiagram, true, m_program);
			}
			else
			{
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DIAGRAM_TOOMANY"), MAX_DIAGRAMS), App.Resources.GetString("MESSAGE_CAPTION_DIAGRAM"), 
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}


		}

		// rimuovi la pagina visualizzata
		private void m_mnuRemoveDiagram_Click(object sender, System.EventArgs e)
		{
			// Removes the selected sheet after confirmation. Indices are renumbered and the
			// project is marked changed whether or not the user confirmed.
			if(tabs.SelectedTab==null)
				return;
			Diagram diagram=((FBD)tabs.SelectedTab.Controls[0]).Diagram;
			DialogResult result = MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEDIAGRAM"),diagram.Name),App.Resources.GetString("MESSAGE_CAPTION_DIAGRAM"),
				MessageBoxButtons.YesNo,
				MessageBoxIcon.Warning);
			if(result==DialogResult.Yes)
			{
				this.Program.Diagrams.Remove(diagram);
				tabs.TabPages.Remove(tabs.SelectedTab);
			}
			FillIndex();
			App.CurrentProject.Changed = true;
		}

		// rinomina la pagina visualizzata
		private void m_mnuRenameDiagram_Click(object sender, System.EventArgs e)
		{
			if(tabs.SelectedTab==null)
				return;
			// The diagram is taken from the selected tab's canvas, so the tab and diagram stay
			// paired.
			Diagram diagram=((FBD)tabs.SelectedTab.Controls[0]).Diagram;
			
			Rename RenameDialog = new Rename(diagram.Name);
			if(RenameDialog.ShowDialog(this) == DialogResult.OK)
			{
				App.CurrentProject.Changed = true;
				
				// The duplicate check also compares against the diagram being renamed, so keeping
				// the current name is reported as already existing.
				bool Alreadyexist = false;
				foreach(Diagram d in m_program.Diagrams )
				{
					if(RenameDialog.newName == d.Name)
					{
						Alreadyexist = true;
						break;
					}
				}
				if(!Alreadyexist)
				{
					diagram.Name = RenameDialog.newName;
					tabs.SelectedTab.Text = diagram.Name;
				}
				else
				{
					MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DIAGRAM_ALREADYEXIST"),MAX_DIAGRAMS), App.Resources.GetString("MESSAGE_CAPTION_DIAGRAM"), MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
		}

		/// <summary>
		/// Right-click on the tab strip shows the sheet menu; Remove is disabled when only one
		/// diagram is left.
		/// </summary>
		private void tabs_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button==MouseButtons.Right)
			{
				if(this.Program.Diagrams.Count == 1)
					m_mnuRemoveDiagram.Enabled=false;
				else
					m_mnuRemoveDiagram.Enabled=true;
				mnu.Show(this,new Point(e.X,e.Y));
			}

		}

		/// <summary>
		///  Notifica che nella pagina ci sono una serie di modifiche da annullare
		/// </summary>
		private void newfbd_UndoMade(FBD.UndoArgs e)
		{
			// An undo hands back a replacement Diagram object; it is put at the diagram's Index
			// and reparented to this program.
			this.Program.Diagrams[e.Diagram.Index] = e.Diagram;
			e.Diagram.Parent = this.Program;
			App.CurrentProject.Changed=true;
		}

		/// <summary>
		/// Opens PID tuning for the block stored when the menu was built.
		/// </summary>
		private void mnuPIDTuning_Click(object sender, System.EventArgs e)
		{
			if (m_beforeMenuShowObject is PIDBlock)
			{
				UITunePid m = new UITunePid((PIDBlock)m_beforeMenuShowObject);
				m.ShowDialog();
			}
		}

		/// <summary>
		/// Mostra la finestra modeless per al selezione del grafico
		/// </summary>
		private void mnu_Click(object sender, EventArgs e)
		{
			// Same conditions as adding a watch. After the user picks a chart, the watch is
			// registered as a chart watch, added as a track and the chart window is shown inside
			// the main window. The picker is disposed whatever the result.
			if(m_beforeMenuShowObject is VariableBlock)
			{
				VariableBlock block = (VariableBlock)m_beforeMenuShowObject;
				Variable v = block.GetVariable(m_program);
				Pin blockpin = (Pin)block.Pins[0];
				if(blockpin.Allocated && blockpin.Connected)
				{
					UISelectGraph m = new UISelectGraph((MainForm)ParentForm);					
					if(m.ShowDialog(this) ==DialogResult.OK)
					{
						Watch w = new Watch(block.Name,block.Remark,blockpin.Address,blockpin.AbsoluteAddress,blockpin.Bit,blockpin.Type,v.MemoryType == Variable.MemoryTypes.ROM, v.Formula, v.InvFormula, v.EU, v.Format, v.OneText, v.ZeroText, block.GetByteLen(blockpin));
						((MainForm)ParentForm).AddChartWatch(w);
						w.Chart = m.GraphForm;
						m.GraphForm.AddTrack(w,w.Name,w.Format,w.EU,w.Remark);
						m.GraphForm.MdiParent = (MainForm)ParentForm;
						m.GraphForm.Show();
						m.GraphForm.Activate();
					}
					m.Dispose();
				}

			}
		}
	}
}
