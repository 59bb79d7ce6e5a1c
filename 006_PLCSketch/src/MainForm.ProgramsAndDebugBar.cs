/*
 * Handles the main window's PLC and program commands (rebuild, import, create, show, save and
 * upload programs), the debug toolbar, the zoom box, channel settings and the splash screen. The
 * current PLC is taken from m_currentplc, or, when that is null, from the PLC node found above the
 * explorer tree's selection. Debug state (the debug block list, property watches, chart and PLC
 * watches, and run/stop/reset commands sent to the PLC) is guarded by the shared DebugSemaphore
 * monitor; start and stop also take m_UpdateSyncro inside it. Program sources are .prg files kept
 * in the owning PLC's Path and named after the program.
 */
using System;
using System.Collections;
using System.Text;
using System.Drawing;
using System.IO;
using System.Threading;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Forms;
using RalroVio.Controls;
using LorleLor.Collections;
using SelriVo.Icons;
using PLCSketch.Resources;
		
namespace PLCSketch
{	
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region Events handling methods
		/// <summary>
		/// Pumps pending window messages first, then calls ControlMenu each time a program window
		/// is activated.
		/// </summary>
		private void ChildWindow_Activated(object sender, System.EventArgs e)
		{
			Application.DoEvents();
			ControlMenu();
		}

		/// <summary>
		/// Re-enables the debug button once the synoptic window closes; the dashboard handler below
		/// does the same.
		/// </summary>
		private void UISynoptic_Closed(object sender, System.EventArgs e)
		{
			btnDebugProject.Enabled = true;
		}

		private void UIDashboard_Closed(object sender, System.EventArgs e)
		{
			btnDebugProject.Enabled = true;
		}



		/// <summary>
		/// These splitter-panel mouse-move handlers have empty bodies, so the events they are
		/// attached to do nothing here.
		/// </summary>
		private void panLeftSize_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{	
		}

		private void panDebugSize_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void panDivideSX_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{	
		}

		private void panDebugSizeH1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void panDebugSizeH2_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void panDebugSizeH3_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void panBottomSize_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		/// <summary>
		/// Rebuild project.
		/// </summary>
		private void m_mnuRebuild_Click(object sender, System.EventArgs e)
		{
			// Same sequence as RebuildOnePLC, but passing null instead of a PLC; changes to one
			// should be mirrored in the other.
			tab.SelectedIndex  = 0;
			
			Cursor = Cursors.WaitCursor;
            // A fresh Compiler is created for every rebuild, so no compiler state carries over
            // between runs.
            Compiler compiler = new Compiler();
			compiler.Rebuild(m_project,null);

			// Every open MDI child is repainted so editors show the rebuilt project data.
			foreach(Form f in MdiChildren)
			{
				f.Refresh();
			}

			// The status bar shows the project version read back after the rebuild, e.g. "Ver. "
			// followed by Version().
			stbRevision.Text = "Ver. " + m_project.Version();

			FillTele();

			Cursor = Cursors.Arrow;
		}
		/// <summary>
		/// Rebuild one PLC.
		/// </summary>
		private void m_mnuPLCCompile_Click(object sender, System.EventArgs e)
		{
			// Does nothing when no PLC is current.
			if(CurrentPLC!=null)
			{
				RebuildOnePLC(CurrentPLC);
			}
		}
		/// <summary>
		/// Do a rebuild of one plc.
		/// </summary>
		/// <param name="plc">Plc to recostruct.</param>
		private void RebuildOnePLC(PLC plc)
		{
			// Switches to the first tab before compiling.
			tab.SelectedIndex  = 0;
			
			Cursor = Cursors.WaitCursor;
            Compiler compiler = new Compiler();
			compiler.Rebuild(m_project,plc);

			foreach(Form f in MdiChildren)
			{
				f.Refresh();
			}

			stbRevision.Text = "Ver. " + m_project.Version();

			FillTele();

			Cursor = Cursors.Arrow;
		}

		#endregion
		#region Methods
		
		/// <summary>
		/// Return current selected plc.
		/// </summary>
		/// <returns></returns>
		public PLC GetCurrentPLC()
		{
			// When m_currentplc is null, the PLC is taken from the Tag of the node returned by
			// GetCurrentPLCNode, under DebugSemaphore; otherwise the CurrentPLC property is
			// returned.
			if(m_currentplc==null)
			{
				// Monitor.Enter and Exit are paired by hand, so the lock stays held if
				// GetCurrentPLCNode throws.
				Monitor.Enter(DebugSemaphore);
				PLCNode node = null;
				node = GetCurrentPLCNode();
				Monitor.Exit(DebugSemaphore);

				// Returns null when the tree selection is not inside a PLC subtree.
				if(node!=null)
					return node.Tag;
				else
					return null;

			}
			else
				return CurrentPLC;
		}
		/// <summary>
		/// Add a watch to PLC watches.
		/// </summary>
		/// <param name="plc">Connected plc.</param>
		/// <param name="watch">Watch to add.</param>
		internal void AddWatch(PLC plc, Watch watch)
		{
			// A null plc is ignored; the lock is still taken and released.
			Monitor.Enter(DebugSemaphore);
	
			// Watches are added to the PLC's own list, not to the chart list filled by
			// AddChartWatch.
			if(plc!=null)
				plc.Watches.Add(watch);

			Monitor.Exit(DebugSemaphore);
		}
		
		/// <summary>
		/// Add a Watch to ChartWatch list.
		/// </summary>
		/// <param name="watch">Watch to add.</param>
		internal void AddChartWatch(Watch watch)
		{
			// ChartWatches is shared with the other debug code, so it is changed only while
			// DebugSemaphore is held.
			Monitor.Enter(DebugSemaphore);
			
			ChartWatches.Add(watch);

			Monitor.Exit(DebugSemaphore);

		}
		
		/// <summary>
		/// Return PLC watches.
		/// </summary>
		/// <returns></returns>
		private System.Collections.ArrayList GetCurrentWatches()
		{
			// Reads m_currentplc directly without the lock and returns null when no PLC is
			// current.
			if(m_currentplc!=null)
				return m_currentplc.Watches;
			else 
				return null;
		}

		/// <summary>
		/// Private method for control current selected plc.
		/// </summary>
		/// <returns></returns>
		private PLCNode GetCurrentPLCNode()
		{
			// Searches at most two levels up: the selected node, its parent, then its grandparent,
			// returning the first that is a PLCNode. Example: a program node under a programs
			// folder under a PLC node resolves to that PLC node.
			if(trwExplorer.SelectedNode==null) return null;

			// The Parent null check is only needed before the grandparent step; "is" already
			// yields false for a null parent.
			if(trwExplorer.SelectedNode is PLCNode)
				return (PLCNode)trwExplorer.SelectedNode;
			else if(trwExplorer.SelectedNode.Parent is PLCNode)
				return (PLCNode)trwExplorer.SelectedNode.Parent;
			else if(trwExplorer.SelectedNode.Parent!=null && trwExplorer.SelectedNode.Parent.Parent is PLCNode)
				return (PLCNode)trwExplorer.SelectedNode.Parent.Parent;
			else return null;
		}
		
		/// <summary>
		/// Import a program for fbd.
		/// Dialog for selecting a filename then copy the file in the project's path, create a node and varplus file.
		/// </summary>
		private void m_mnuPLCImportProgram_Click(object sender, System.EventArgs e)
		{
			// The file dialog opens in the PLC's folder, where programs are expected to live.
			PLC plc = GetCurrentPLC(); 
		
			OpenFileDialog dig = new OpenFileDialog();

			dig.Title = App.Resources.GetString("CAPTION_IMPORTPROGRAM");
			dig.InitialDirectory = plc.Path;

			// The filter shows only .prg files, under a localized label.
			dig.Filter = App.Resources.GetString("STRING_PROGRAMFILES") + "(*.prg)|*.prg";
			
			if(dig.ShowDialog(this)==DialogResult.OK)
			{
				FileInfo file = new FileInfo(dig.FileName);
				
				// Name and directory come from the chosen file; the name becomes the program name.
				string name = System.IO.Path.GetFileNameWithoutExtension(dig.FileName);
				string path = System.IO.Path.GetDirectoryName(dig.FileName);

				FileInfo destfile = new FileInfo(plc.Path+"\\"+name+".prg");
				// Backslashes in plc.Path are replaced with the platform separator before
				// comparing. When the file already sits in the PLC folder no copy is made;
				// otherwise it is copied, and the import is refused if a file with that name is
				// already there.
				if(path != plc.Path.Replace('\\', System.IO.Path.DirectorySeparatorChar))
				{
					if(!destfile.Exists)
						file.CopyTo(destfile.FullName);
					else
					{
						MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_CANNOTIMPORT_FILEPROGRAMALREADYEXISTS"),name),App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),MessageBoxButtons.OK,MessageBoxIcon.Error);
						return;
					}

				}
				// Programs already listed in ProgramsFile are rejected by name, even when the file
				// copy above succeeded.
				if(!plc.ProgramsFile.Contains(name))
				{
					string file_varplus = Program.GetFileName(plc,name);
					
					// The program is loaded as an FBDProgram from the path Program.GetFileName
					// builds for this PLC and name, and the name is then set from the file name.
					Program prg = Program.Load("FBDProgram",file_varplus);
					prg.Name = name;

					plc.AddProgram(prg);

					ProgramNode prn = new ProgramNode(plc,prg.Name);
					// The new node goes under whatever tree node is selected at this moment.
					trwExplorer.SelectedNode.Nodes.Add(prn);
					prn.Tag = prg;
				
					// Saves project, PLC, then program, so the project and PLC files list the new
					// program.
					SaveOnlyProject();
					plc.Save();
					SaveProgram(prg);
					
				}
				else
				{
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_CANNOTIMPORT_PROGRAMALREADYEXISTS"),name),App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}

			
		}
		
		/// <summary>
		/// A new program.
		/// </summary>
		private void m_mnuPLCAddProgram_Click(object sender, System.EventArgs e)
		{
			
			// The dialog receives the current PLC and builds the Program itself; dig.Program is
			// read only after OK.
			PLC plc = GetCurrentPLC();
			PLCSketch.UI.CreateProgramForm dig = new PLCSketch.UI.CreateProgramForm(plc);
			
			if(dig.ShowDialog(this)==DialogResult.OK)
			{
				// The project is flagged as changed as soon as OK is pressed, before the duplicate
				// checks below.
				App.CurrentProject.Changed = true;
				Program prg = dig.Program;
				if(!plc.ProgramsFile.Contains(prg.Name))
				{
					// Two checks guard creation: the name must not be in ProgramsFile, and no .prg
					// file of that name may exist in the PLC folder.
					FileInfo file = new FileInfo(plc.Path+"\\"+prg.Name+".prg");
					if(!file.Exists)
					{

						CurrentPLC.AddProgram(prg);
					
						// The node is added under the PLC node's ProgramsNode.
						GetCurrentPLCNode().ProgramsNode.Nodes.Add(new ProgramNode(prg));
						
						
						// A new FBD program starts with one diagram, named from the STRING_SHEET
						// format with sheet number 1.
						if(prg is FBDProgram)
						{
							((FBDProgram)prg).Diagrams.Add(new Diagram(prg));		
							((RalroVio.Controls.Diagram)((FBDProgram)prg).Diagrams[0]).Name = string.Format(App.Resources.GetString("STRING_SHEET"),1);
						}

						// The program is written to disk before its window opens, then the project
						// is saved.
						SaveProgram(prg);

						ShowProgram(prg);
						SaveOnlyProject();
					}
					else
					{
						
						MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PROGRAMFILEALREADYEXISTS"),prg.Name),App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				
				}
				else
				{
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PROGRAMNAMEALREADYEXISTS"),prg.Name),App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}

			}
		}
		
		/// <summary>
		/// Create a ide for program.
		/// </summary>
		/// <param name="program">Program to show.</param>
		private void ShowProgram(Program program)
		{
			// If a UIFBDProgram window already shows this exact Program instance (reference
			// comparison), no new window is created; the check looks only at UIFBDProgram windows.
			foreach(Form c in MdiChildren)
			{
				if(c is UIFBDProgram && ((UIFBDProgram)c).Program == program)
					return;
			}
			// fbd
			if(program.Type == "FBDProgram")
			{
				// The new FBD editor copies the form's current DebugMode.
				UIFBDProgram fbduiprn = new UIFBDProgram((FBDProgram)program);
				fbduiprn.DebugMode = DebugMode;
				
				fbduiprn.Closed += new System.EventHandler(this.ProgramUI_Closed);
				fbduiprn.Activated += new System.EventHandler(this.ChildWindow_Activated);

				fbduiprn.MdiParent = this;
				fbduiprn.Show();

				// The grid toolbar button and the editor's DrawGrid are both set from the
				// program's stored ShowGrid value.
				tlbDrawGrid.Pushed = fbduiprn.DrawGrid = ((FBDProgram)program).ShowGrid;

			}
			// C
			if(program.Type == "CProgram")
			{
				// C programs open a UICProgram window with no Closed or Activated handlers
				// attached.
				new UICProgram((CProgram)program){MdiParent=this}.Show();
			}

		}
		
		/// <summary>
		/// Save a program serialized in xml file.
		/// </summary>
		private void SaveProgram(Program programtosave)
		{
			if(m_project!=null)
			{
				string path;
				
				// The target path is rebuilt from the owning PLC's Path and the program name, e.g.
				// a program "Main" is saved as Path\Main.prg.
				path  = programtosave.PLC.Path+"\\"+programtosave.Name+".prg";
				
				try 
				{
					// Save errors are shown to the user and not rethrown, so callers carry on
					// after a failed save.
					programtosave.Save(path);
				}
				catch(Exception e) 
				{
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_CANNOTSAVEPROGRAM"),e.Message),App.Resources.GetString("MESSAGE_CAPTION_SAVE"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
						
		}

		/// <summary>
		/// Load a program and show user interface for it.
		/// </summary>
		/// <param name="type">Program type. ("FBDProgram").</param>
		/// <param name="filename">Program file name.</param>
		private void LoadAndShowProgram(out Program program,PLC plc, string type,string filename)
		{
			// program stays null if Load throws; if Load succeeds but a later step throws, program
			// stays set to the loaded object.
			program = null;
			
			try
			{
				// type selects the Program subclass to load, e.g. "FBDProgram".
				program = Program.Load(type,filename);
				program.PLC = plc;
				ShowProgram(program);
			}
			catch(System.IO.FileNotFoundException)
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTLOADPROGRAM_NOTEXISTS") ,App.Resources.GetString("MESSAGE_CAPTION_LOAD"),MessageBoxButtons.OK,MessageBoxIcon.Error);
			}
			catch(Exception ec)
			{
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_CANNOTLOADPROGRAM"),ec.Message) ,App.Resources.GetString("MESSAGE_CAPTION_LOAD"),MessageBoxButtons.OK,MessageBoxIcon.Error);
			}

		}
		
		/// <summary>
		/// Create a splash form.
		/// </summary>
		public void StartSplash()
		{
			// The splash image is read from splash.png in the execution path; Image.FromFile
			// throws if that file is missing.
			Splash = new SplashForm(Image.FromFile(System.IO.Path.Combine(App.GetExecutionPath(), "splash.png")), 4);
		
			Splash.Start();
			// Blocks the calling thread for 500 ms after starting the splash.
			System.Threading.Thread.Sleep(500);
		}

		/// <summary>
		/// Close a splash form.
		/// </summary>
		public void CloseSplash()
		{
			if( Splash == null ) return;

			// CloseForm is run through Invoke, on the thread that owns the splash form's handle.
			Splash.Invoke ( new EventHandler ( Splash.CloseForm ) );
			
			this.Activate ();
		}
		
		/// <summary>
		/// Handle DDCCompact/DDCSC debug toolbar.
		/// </summary>
		private void tlbDebug_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Set only for a DDCCompact that is slave-as-CPU with a generic SmartBoard as its
			// first board; for that case Play and Stop do nothing.
			bool isDDC19R1_4x = false;

			// boardslist[0] is read without a count check, so a DDCCompact slave-as-CPU needs at
			// least one board here.
			if ((m_currentplc is DDCCompact) && 
				((DDCCompact)m_currentplc).IsSlaveAsCPU && 
				(((DDCCompact)m_currentplc).Boards.boardslist[0] is SmartBoard) &&
				(((DDCCompact)m_currentplc).Boards.boardslist[0] as SmartBoard).IsGeneric)
				isDDC19R1_4x = true;

			// The button tests below are separate ifs, so each click is checked against every
			// branch in turn.
			if(e.Button==tlbPlay) 
			{
				if(isDDC19R1_4x)
					return;
				
				if(MessageBox.Show(ResStrings.QUESTION_RUNPROGRAMS,ResStrings.CAPTION_RUNPROGRAMS,MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
				{
					// Lock order is DebugSemaphore first, then m_UpdateSyncro; Stop uses the same
					// order, and any new path taking both should keep it.
					Monitor.Enter(DebugSemaphore);
					if(m_currentplc!=null)
					{
						// Monitor.Enter(obj, ref writelock) sets writelock only when the lock is
						// taken, so finally releases m_UpdateSyncro only if it was acquired.
						bool writelock = false;
						try
						{
							Monitor.Enter(this.m_UpdateSyncro, ref writelock);	
							m_currentplc.StartPrograms();
							// Waits 500 ms after StartPrograms before GetPLCState reads the PLC
							// state; any error in this block is swallowed.
							System.Threading.Thread.Sleep(500);
							GetPLCState(m_currentplc);
						}
							catch{}
						finally
						{
							if(writelock)
								Monitor.Exit(this.m_UpdateSyncro);

						}
						
					}

					UpdateTreeIcons();
					Monitor.Exit(DebugSemaphore);
					// An extra 250 ms pause after the locks are released.
					System.Threading.Thread.Sleep(250);
				}
			}

			// Stop mirrors Play but releases DebugSemaphore in the catch before rethrowing, so the
			// lock is not left held when the error leaves the handler.
			if(e.Button==tlbStop) 
			{
				if(isDDC19R1_4x)
					return;
				
				if(MessageBox.Show(ResStrings.QUESTION_STOPPROGRAMS,ResStrings.CAPTION_STOPPROGRAMS,MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
				{
					Monitor.Enter(DebugSemaphore);
					if(m_currentplc!=null)
					{
						bool writelock = false;
						try
						{
							Monitor.Enter(this.m_UpdateSyncro, ref writelock);	
							// Unlike play, errors here are passed on, so an exception skips
							// UpdateTreeIcons.
							m_currentplc.StopPrograms();
							System.Threading.Thread.Sleep(500);
							GetPLCState(m_currentplc);
						}
						catch
						{
							Monitor.Exit(DebugSemaphore);
							throw;
						}
						finally
						{
							if(writelock)
								Monitor.Exit(this.m_UpdateSyncro);

						}
					}
					
					UpdateTreeIcons();
					Monitor.Exit(DebugSemaphore);
				}
			}

			if(e.Button==tlbEUShow) 
			{
				// Stores the toggle state of the EU button.
				m_EUShow = e.Button.Pushed;
			}

			// Stopping debug reuses the Debug Deactivate menu handler through PerformClick.
			if(e.Button == tlbStopDebug)
			{
				m_mnuDebugDeactivate.PerformClick();
			}

			// Runs only when a PLC is current.
			if(e.Button == btnDebugResetDiagnostic && m_currentplc!=null)
			{
				// m_writingpossible is true only while the reset is in progress and false again
				// afterwards, whichever way it ends.
				m_writingpossible = true;

				Monitor.Enter(DebugSemaphore);
				try
				{
					tab.SelectedTab = this.tabOutput;
                    // The output window is emptied so only this reset's messages are shown.
                    App.OutputWindow.Text = "";
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_START"),DateTime.Now.ToLongTimeString()));
					m_currentplc.ResetDiagnostic();
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_OK"),DateTime.Now.ToLongTimeString()));
				}
				catch(LorleLor.IO.IOException ec)
				{
					// LorleLor IO error codes pick the message: busy port, no board response, PLC
					// not connected on the channel port, or otherwise a cannot-open message; a
					// failure line follows each.
					if(ec.ErrorCode==LorleLor.IO.IOErrors.CannotOpenHWND)
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTBUSY"),App.ComSettings.Port));
					else if(ec.ErrorCode==LorleLor.IO.IOErrors.NoCommunicationWithBoard)
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTERROR"),App.ComSettings.Port));
					else if(ec.ErrorCode==LorleLor.IO.IOErrors.CannotOpenChannel)
						App.AddOutputString(string.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"),m_currentplc.Name,m_currentplc.Code, App.Channel.Port));
					else 
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_CANNOTOPEN"),App.ComSettings.Port));
					
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"),DateTime.Now.ToLongTimeString()));
				}
				catch
				{
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"),DateTime.Now.ToLongTimeString()));
				}
				finally
				{
					Monitor.Exit(DebugSemaphore);
				}
					
				m_writingpossible = false;
			}

			// Same flow as the diagnostic reset, calling ResetAlarms with its own start and ok
			// messages.
			if(e.Button == btnDebugResetAlarms && m_currentplc!=null)
			{
				m_writingpossible = true;

				Monitor.Enter(DebugSemaphore);
				try
				{
					tab.SelectedTab = this.tabOutput;
                    App.OutputWindow.Text = "";
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETALARMS_START"),DateTime.Now.ToLongTimeString()));
					m_currentplc.ResetAlarms();
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETALARMS_OK"),DateTime.Now.ToLongTimeString()));
				}
				catch(LorleLor.IO.IOException ec)
				{
					if(ec.ErrorCode==LorleLor.IO.IOErrors.CannotOpenHWND)
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTBUSY"),App.ComSettings.Port));
					else if(ec.ErrorCode==LorleLor.IO.IOErrors.NoCommunicationWithBoard)
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTERROR"),App.ComSettings.Port));
					else if(ec.ErrorCode==LorleLor.IO.IOErrors.CannotOpenChannel)
						App.AddOutputString(string.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"),m_currentplc.Name,m_currentplc.Code, App.Channel.Port));
					else 
						App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATION_ERROR_CANNOTOPEN"),App.ComSettings.Port));
					
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"),DateTime.Now.ToLongTimeString()));
				}
				catch
				{
					App.AddOutputString(string.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"),DateTime.Now.ToLongTimeString()));
				}
				finally
				{
					Monitor.Exit(DebugSemaphore);
				}
				m_writingpossible = false;
			}

		}
		
		/// <summary>
		/// Add a block to debug list.
		/// </summary>
		/// <param name="b">Code block to add.</param>
		/// <param name="plccode">PLC code.</param>
		public void AddDebugBlock(Block b, Int32 plccode)
		{
			Monitor.Enter(DebugSemaphore);
			// The PLC code is stored in the block's intTag.
			b.intTag = plccode;

			// All four modifier text boxes are hidden whenever the debug block list changes.
			txtWatchModifier.Visible = false;
			txtPropertyWatchModifier.Visible = false;
			txtDACModifier.Visible = false;
			txtDOModifier.Visible = false;
					
			
			// Blocks are appended with no duplicate check.
			m_debugblocks.Add(b);
			
			// Property watches are cleared on every add, so adding a second block leaves the list
			// empty.
			PropertyWatches.Clear();
			lswPropertyWatches.Items.Clear();
	
			// If only one block and this block has properties
			if(m_debugblocks.Count==1 && b is CodeBlock && ((CodeBlock)b).HasProperties())
			{
				CodeBlock cb = (CodeBlock)b;
				
				foreach(Property prop in cb.GetProperties())
				{
					Watch w = new Watch();
			
					w.Name = prop.Name;
					if(prop.MemoryArea==Property.MemoryAreas.WORKBUFFER_AREA)
					{
						// The watch label shows the offset as two hex digits, e.g. Address 0x0A
						// gives "WB(+0AH)".
						w.Address = string.Format("WB(+{0:X2}H)",prop.Address);
						// Absolute address is offset plus the area base, e.g. 0x0A plus a
						// WorkingBufferAddress of 0x100 gives 0x10A. Properties in none of the
						// three areas keep the Watch defaults for both addresses.
						w.AbsoluteAddress = prop.Address+cb.PrimitiveModule.WorkingBufferAddress;
					}
					else if(prop.MemoryArea==Property.MemoryAreas.SETPOINT_AREA)
					{
						w.Address = string.Format("SP(+{0:X2}H)",prop.Address);
						w.AbsoluteAddress = prop.Address+cb.PrimitiveModule.SetpointsBufferAddress;

					}
					else if(prop.MemoryArea==Property.MemoryAreas.WORKBACKUPBUFFER_AREA)
					{
						w.Address = string.Format("WBB(+{0:X2}H)",prop.Address);
						w.AbsoluteAddress = prop.Address+cb.PrimitiveModule.BackupWorkingBufferAddress;
					}

					// The remaining fields are copied one to one from the property.
					w.Bit = prop.Bit;
					w.Type = prop.Type;
					w.Remark = prop.Remark;
					w.Formula = prop.Formula;
					w.InvFormula = prop.InvFormula;
					w.EU = prop.EU;
					w.Readonly = prop.ReadOnly;
					w.OneText = prop.OneText;
					w.ZeroText = prop.ZeroText;
					// Length is looked up in Pin.TypeLen using the property type's integer value.
					w.Len = Pin.TypeLen[(int)prop.Type];
					// The display format is built from the property's digit count by FormatNET.
					w.Format = FormatNET(prop.Digits);

					PropertyWatches.Add(w);
				}

				FillPropertyWatches();
		
			}

			Monitor.Exit(DebugSemaphore);
		}

		/// <summary>
		/// Remove a code block from debbug list.
		/// </summary>
		/// <param name="b">Code block to remove.</param>
		public void RemoveDebugBlock(Block b)
		{
			Monitor.Enter(DebugSemaphore);
			// Each pin's shown value is reset to "-" before the block leaves the list, so stale
			// values are not left on the diagram.
			foreach(Pin p in b.Pins)
				p.ValueToShow = "-";

			m_debugblocks.Remove(b);
			Monitor.Exit(DebugSemaphore);
		}
		
		/// <summary>
		/// Clear debug list.
		/// </summary>
		public void RemoveAllDebugBlocks()
		{
			Monitor.Enter(DebugSemaphore);
			// Same pin reset as RemoveDebugBlock, for every block, before the list and property
			// watches are cleared.
			foreach(Block b in m_debugblocks)
				foreach(Pin p in b.Pins)
				p.ValueToShow = "-";
			
			m_debugblocks.Clear();
			PropertyWatches.Clear();

			txtWatchModifier.Visible = false;
			txtPropertyWatchModifier.Visible = false;
			txtDACModifier.Visible = false;
			txtDOModifier.Visible = false;
		
			lswPropertyWatches.Items.Clear();
			Monitor.Exit(DebugSemaphore);
		}
		#endregion

		#region Compiler

		/// <summary>
		/// Compiler setting for the selected plc.
		/// </summary>
		private void m_mnuPLCCompilerSettings_Click(object sender, System.EventArgs e)
		{
			PLC plc = GetCurrentPLC(); 
			if(plc!=null)
			{
				PLCSketch.UI.UICompilerSettings c = new PLCSketch.UI.UICompilerSettings(plc);
				c.ShowDialog(this);
				
			}
		}

		#endregion

		#region Uploader

		/// <summary>
		/// Upload a single plc.
		/// </summary>
		private void m_mnuPLCDownload_Click(object sender, System.EventArgs e)
		{
			// The second tab is shown while the upload dialog is open; after OK the first tab is
			// selected again.
			tab.SelectedIndex = 1;

			// The single current PLC is wrapped in a PLCs collection so the same dialog and
			// Uploader.Download serve one PLC or all of them.
			PLCs plcs = new PLCs();
			plcs.Add(GetCurrentPLC());
			
			PLCSketch.UI.UploadConfigurationForm dig = new PLCSketch.UI.UploadConfigurationForm(plcs);
			
			if(dig.ShowDialog(this)==DialogResult.OK) 
			{
				tab.SelectedIndex = 0;

				Cursor = Cursors.WaitCursor;
				
				// The dialog is disposed and pending messages are processed before the upload
				// starts.
				dig.Dispose();
				
				Application.DoEvents();

			
				Uploader up = new Uploader(this.Project);
				up.Download(plcs);

				Cursor = Cursors.Arrow;

				// Progress and action text are reset to zero and empty once Download returns.
				App.SetProgress(0);
				App.SetAction("");
			}

		}

		/// <summary>
		/// Upload all plcs.
		/// </summary>
		private void m_mnuUpload_Click(object sender, System.EventArgs e)
		{
			tab.SelectedIndex = 1;

			// Same flow as the single-PLC download, with every PLC in the project.
			PLCSketch.UI.UploadConfigurationForm dig = new PLCSketch.UI.UploadConfigurationForm(m_project.PLCs);
			if(dig.ShowDialog(this)==DialogResult.OK) 
			{
				tab.SelectedIndex = 0;
				
				Cursor = Cursors.WaitCursor;
				dig.Dispose();
				
				Application.DoEvents();

				Uploader up = new Uploader(this.Project);
				up.Download(m_project.PLCs);

				Cursor = Cursors.Arrow;

				App.SetProgress(0);
				App.SetAction("");
			}
		}

		#endregion


		/// <summary>
		/// Handle COM settings.
		/// </summary>
		private void m_mnuComSettings_Click(object sender, System.EventArgs e)
		{
			PLCSketch.UI.UIChannelsSettings f = new PLCSketch.UI.UIChannelsSettings();
			
            if (f.ShowDialog(this) == DialogResult.OK)
            {
                // On OK the project's channel list is rebuilt in a fixed order (serial, TCP/IP,
                // UDP), and the reverse TCP/IP settings are stored separately as the listener.
                this.Project.WPFProject.ChannelsConfiguration.Channels.Clear();
                this.Project.WPFProject.ChannelsConfiguration.Channels.Add(App.SerialChannelSettings);
                this.Project.WPFProject.ChannelsConfiguration.Channels.Add(App.TcpIpChannelSettings);
                this.Project.WPFProject.ChannelsConfiguration.Channels.Add(App.UDPChannelSettings);
                this.Project.WPFProject.ChannelsConfiguration.Listener = App.TcpIpReverseChannelSettings;

                // The status bar shows the current channel for the active connection type.
                stbCom.Text = App.Channel.ToString(App.ConnectionType);
            }
		}

		/// <summary>
		/// Search for a valid com port in system.
		/// </summary>
		private void m_mnuSetComDefault_Click(object sender, System.EventArgs e)
		{
			// An empty string from CreateDefaultComPort means no port was found.
			string defaultport = App.CreateDefaultComPort();
			
			// The port found is stored in the serial settings and shown in upper case.
			if(defaultport!="")
			{
				App.SerialChannelSettings.PortName = defaultport;
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_FINDCOMPORT"),defaultport.ToUpper()),App.Resources.GetString("MESSAGE_CAPTION_SERIALSEARCH"),MessageBoxButtons.OK,MessageBoxIcon.Information);
				stbCom.Text = App.Channel.ToString(App.ConnectionType);
			}
			else
				MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTFINDCOMPORT"),App.Resources.GetString("MESSAGE_CAPTION_SERIALSEARCH"),MessageBoxButtons.OK,MessageBoxIcon.Warning);
		}

		/// <summary>
		/// Call function for control zoom on fbd ide.
		/// </summary>
		private void m_cmbZoom_TextChanged(object sender, System.EventArgs e)
		{
			string c = m_cmbZoom.Text; 
			// Only text with '%' after at least one character is parsed: "150%" gives "150" and a
			// zoom of 1.5; "%" alone or "150" without '%' is ignored.
			if(c.IndexOf('%')>0)
			{
				c = c.Substring(0,c.IndexOf('%'));

				try
				{
					// Parse errors are swallowed, and the zoom only applies when the active child
					// is an FBD editor.
					float f = float.Parse(c);

					if(this.ActiveMdiChild is UIFBDProgram)
					{
						((UIFBDProgram)ActiveMdiChild).Zoom = f/100;
					}
				}
				catch{}
			}
		}

		/// <summary>
		/// Same parsing as the TextChanged handler, run when a list item is picked.
		/// </summary>
		private void m_cmbZoom_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			string c = m_cmbZoom.Text; 
			if(c.IndexOf('%')>0)
			{
				c = c.Substring(0,c.IndexOf('%'));

				try
				{
					float f = float.Parse(c);

					if(this.ActiveMdiChild is UIFBDProgram)
					{
						((UIFBDProgram)ActiveMdiChild).Zoom = f/100;
					}
				}
				catch{}
			}
		}

		private void m_cmbZoom_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar=='\r')
			{
				// Enter adds a missing '%' so typed text such as "80" becomes "80%" and is
				// applied; the key is marked handled.
				if(m_cmbZoom.Text.IndexOf('%') == -1) m_cmbZoom.Text+="%";
				m_cmbZoom_TextChanged(null,null);
                e.Handled = true;
			}
		}

		/// <summary>
		/// Push zoom.
		/// </summary>
		public void ZoomPlus()
		{
			// Applies the current text first, then steps to the next list item unless already at
			// the last.
			m_cmbZoom_TextChanged(null,null);
			if(m_cmbZoom.SelectedIndex<m_cmbZoom.Items.Count-1)
			{
				m_cmbZoom.SelectedIndex = m_cmbZoom.SelectedIndex+1;
			}
		}

		/// <summary>
		/// Pop zoom.
		/// </summary>
		public void ZoomMinus()
		{
			m_cmbZoom_TextChanged(null,null);
			// Steps down only while the index is above 1, so this method never selects index 0.
			if(m_cmbZoom.SelectedIndex>1)
			{
				m_cmbZoom.SelectedIndex = m_cmbZoom.SelectedIndex-1;
			}
		}

		/// <summary>
		/// Request scheduling results. 
		/// </summary>
		private void m_mnuSchedulingResult_Click(object sender, System.EventArgs e)
		{
			// The type test uses m_currentplc, while the dialog receives GetCurrentPLC().
			if(m_currentplc is DDCWce)
			{
				PLCSketch.UI.UIWceSchedulingResults dig = new PLCSketch.UI.UIWceSchedulingResults(GetCurrentPLC() as DDCWce);
				
				dig.ShowDialog(this);
			}
			else
			{
				PLCSketch.UI.UISchedulingResults dig = new PLCSketch.UI.UISchedulingResults(GetCurrentPLC());
				
				dig.ShowDialog(this);
			}
		}

		/// <summary>
		/// Deallocate XP memory area.
		/// </summary>
		private void m_mnuReallocXPResult_Click(object sender, System.EventArgs e)
		{
			if(MessageBox.Show(App.Resources.GetString("QUESTION_DEALLOCATEXP"),App.Resources.GetString("MESSAGE_CAPTION_COMPILE"),MessageBoxButtons.YesNo,MessageBoxIcon.Question) == DialogResult.Yes)
			{
				// Runs only after a Yes answer and clears every allocation in the current PLC's
				// setpoints buffer.
				m_currentplc.SetpointsBuffer.ClearAllocations();		
			}
		}

		/// <summary>
		/// Show memory areas.
		/// </summary>
		private void m_mnuResultsConfigurationBuffer_Click(object sender, System.EventArgs e)
		{
			// Three parallel arrays, one slot per PLC in project order, filled using the shared
			// index i.
			byte[][] content = new byte[m_project.PLCs.Count][];
			int[] start = new int[m_project.PLCs.Count];
			string[] name = new string[m_project.PLCs.Count];

			int i = 0;
			
			foreach(PLC p in m_project.PLCs)
			{
				LorleLor.Serialization.INHX32 inhx = new LorleLor.Serialization.INHX32();
				
				try
				{
					// A PLC whose HEX file cannot be read, or has no address bounds, gets a null
					// content entry.
					if(inhx.ReadFile(p.ConfigurationHEXFilePath))
					{
						Int32 starta = 0,endd=0;
						if(inhx.GetAddressBounds(ref starta,ref endd))
						{
							start[i]= starta;
							// The buffer spans the full address range, e.g. start 0x100 and end
							// 0x1FF give 256 bytes.
							content[i] = new byte[endd-starta+1];
							
							while(!inhx.EndOfFile())
							{
								Int32 add;
								byte[] buff;
								inhx.GetBuffer(out add,out buff);
								// Each record is copied at its address minus the start, e.g. a
								// record at 0x120 lands at offset 0x20.
								Array.Copy(buff,0,content[i],add-starta,buff.Length);
							}
						}
						else
							content[i] = null;
					}
					else
						content[i] = null;
					

					// The name is set only when no exception occurred, so a failed read leaves
					// both content and name null at that index.
					name[i] = p.ToString();
				}
				catch
				{
					// Any read error is swallowed; i is still incremented after the finally,
					// keeping the arrays aligned.
					content[i] = null;
				}
				finally
				{
					inhx.Dispose();
				}
				i++;
			}

			// The dialog receives the arrays with null entries kept in place, one per PLC.
			PLCSketch.UI.MemoryAreas ma = new PLCSketch.UI.MemoryAreas(content,start,name);
			ma.Text = App.Resources.GetString("STRING_FORMTITLE_CONFIGURATIONAREAS");

			ma.ShowDialog();

		}
	}
}
