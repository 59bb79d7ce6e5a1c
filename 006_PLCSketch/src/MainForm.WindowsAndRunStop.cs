/*
 * Builds a byte image per PLC for the program, setpoint and field files and shows them in one
 * dialog. It also handles main-window shutdown, MDI child activation, toolbar layout, the
 * variable, structure and exchange-area editors, and starting or stopping PLC programs. The three
 * buffer handlers share one pattern: an INHX32 reader gives the address bounds and then data
 * blocks, which are copied into a zero-based array, with null standing for any file that could not
 * be used. Activating a child window updates the current PLC, zoom and tool state, the explorer
 * selection and toolbar layout. Run and Stop both open App.Channel, act on the current PLC and
 * close the channel in a finally block.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using PLCSketch.Resources;
using RalroVio.Controls;
using PLCSketch.UI;
using LorleLor.Serialization;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
        #region Methods		
        /// <summary>
        /// Walks the project's PLCs in order and fills three arrays that share one index. For each
        /// PLC it reads the program file, sizes a buffer from the lowest to the highest address
        /// inclusive, and copies each block to its address minus the minimum. Example: bounds
        /// 0x100..0x1FF give 256 bytes, and a block at 0x120 lands at index 0x20. If the read
        /// fails, there are no bounds, or an exception is thrown, the entry stays null and its
        /// tabAddress stays 0.
        /// </summary>
        private void m_mnuResultsProgramBuffer_Click(object sender, System.EventArgs e)
        {
            byte[][] tabMemArea = new byte[m_project.PLCs.Count][];
            int[] tabAddress = new int[m_project.PLCs.Count];
            string[] tabPLCName = new string[m_project.PLCs.Count];

            int i = 0;
            foreach (PLC item in m_project.PLCs)
            {
                INHX32 ffile;
                ffile = new INHX32();
                // Only this handler sets m_uhaddress on the reader, and only for StandAlonePLC. It
                // is set before ReadFile is called.
                if (item is StandAlonePLC)
                    ffile.m_uhaddress = 0;

                try
                {
                    if (true == ffile.ReadFile(item.ProgramsHEXFilePath))
                    {
                        int iAdressMin = 0;
                        int iAdressMax = 0;
                        if (true == ffile.GetAddressBounds(ref iAdressMin, ref iAdressMax))
                        {
                            tabAddress[i] = iAdressMin;
                            tabMemArea[i] = new byte[iAdressMax - iAdressMin + 1];

                            // Each GetBuffer call returns one block's start address and bytes,
                            // until EndOfFile reports true. A block reaching past the computed
                            // bounds makes Array.Copy throw, and the catch below then nulls this
                            // entry.
                            while (false == ffile.EndOfFile())
                            {
                                int iAdress;
                                byte[] buffer;
                                ffile.GetBuffer(out iAdress, out buffer);
                                Array.Copy(buffer, 0, tabMemArea[i], iAdress - iAdressMin, buffer.Length);
                            }
                        }
                        else
                        {
                            tabMemArea[i] = null;
                        }
                    }
                    else
                    {
                        tabMemArea[i] = null;
                    }
                    // The name is only set when nothing threw before this point, so a PLC whose
                    // read failed by exception keeps a null name as well as a null buffer.
                    tabPLCName[i] = item.ToString();
                }
                catch
                {
                    tabMemArea[i] = null;
                }
                finally
                {
                    // The reader is disposed for every PLC, whether the read succeeded, returned
                    // false or threw.
                    ffile.Dispose();
                }


                // Incremented outside the try so the three arrays stay aligned with the PLC order
                // even when one PLC fails.
                i++;
            }

            UI.MemoryAreas mem = new PLCSketch.UI.MemoryAreas(tabMemArea, tabAddress, tabPLCName);
            mem.Text = App.Resources.GetString("STRING_FORMTITLE_CONFIGURATIONAREAS");
            mem.ShowDialog();
        }

        /// <summary>
        /// Same flow as the program buffer, but it reads SetpointsHEXFilePath and never adjusts
        /// m_uhaddress.
        /// </summary>
        private void m_mnuDefaultSetpointBuffer_Click(object sender, System.EventArgs e)
        {
            byte[][] tabMemArea = new byte[m_project.PLCs.Count][];
            int[] tabAddress = new int[m_project.PLCs.Count];
            string[] tabPLCName = new string[m_project.PLCs.Count];

            int i = 0;
            foreach (PLC item in m_project.PLCs)
            {
                INHX32 ffile;
                ffile = new INHX32();
                try
                {
                    if (true == ffile.ReadFile(item.SetpointsHEXFilePath))
                    {
                        int iAdressMin = 0;
                        int iAdressMax = 0;
                        if (true == ffile.GetAddressBounds(ref iAdressMin, ref iAdressMax))
                        {
                            tabAddress[i] = iAdressMin;
                            tabMemArea[i] = new byte[iAdressMax - iAdressMin + 1];

                            while (false == ffile.EndOfFile())
                            {
                                int iAdress;
                                byte[] buffer;
                                ffile.GetBuffer(out iAdress, out buffer);
                                Array.Copy(buffer, 0, tabMemArea[i], iAdress - iAdressMin, buffer.Length);
                            }
                        }
                        else
                        {
                            tabMemArea[i] = null;
                        }
                    }
                    else
                    {
                        tabMemArea[i] = null;
                    }
                    tabPLCName[i] = item.ToString();

                }
                catch
                {
                    tabMemArea[i] = null;
                }
                finally
                {
                    ffile.Dispose();
                }
                i++;
            }

            UI.MemoryAreas mem = new PLCSketch.UI.MemoryAreas(tabMemArea, tabAddress, tabPLCName);
            mem.Text = App.Resources.GetString("STRING_FORMTITLE_CONFIGURATIONAREAS");
            mem.ShowDialog();
        }

        /// <summary>
        /// Same flow again, using FieldHEXFilePath. Null entries mark PLCs whose file could not be
        /// read or bounded.
        /// </summary>
        private void m_mnuResultsFieldBuffer_Click(object sender, System.EventArgs e)
        {
            byte[][] tabMemArea = new byte[m_project.PLCs.Count][];
            int[] tabAddress = new int[m_project.PLCs.Count];
            string[] tabPLCName = new string[m_project.PLCs.Count];

            int i = 0;
            foreach (PLC item in m_project.PLCs)
            {
                INHX32 ffile;
                ffile = new INHX32();
                try
                {
                    if (true == ffile.ReadFile(item.FieldHEXFilePath))
                    {
                        int iAdressMin = 0;
                        int iAdressMax = 0;
                        if (true == ffile.GetAddressBounds(ref iAdressMin, ref iAdressMax))
                        {
                            tabAddress[i] = iAdressMin;
                            tabMemArea[i] = new byte[iAdressMax - iAdressMin + 1];

                            while (false == ffile.EndOfFile())
                            {
                                int iAdress;
                                byte[] buffer;
                                ffile.GetBuffer(out iAdress, out buffer);
                                Array.Copy(buffer, 0, tabMemArea[i], iAdress - iAdressMin, buffer.Length);
                            }
                        }
                        else
                        {
                            tabMemArea[i] = null;
                        }
                    }
                    else
                    {
                        tabMemArea[i] = null;
                    }
                    tabPLCName[i] = item.ToString();
                }
                catch
                {
                    tabMemArea[i] = null;
                }
                finally
                {
                    ffile.Dispose();
                }

                i++;
            }

            UI.MemoryAreas mem = new PLCSketch.UI.MemoryAreas(tabMemArea, tabAddress, tabPLCName);
            mem.Text = App.Resources.GetString("STRING_FORMTITLE_CONFIGURATIONAREAS");
            mem.ShowDialog();
        }


		/// <summary>
		/// Debug mode is switched off first, so it is cleared even if the close is then cancelled.
		/// For a changed project, Yes saves and closes, No closes without saving, and Cancel sets
		/// e.Cancel and returns before any child window, timer or channel is touched.
		/// </summary>
		private void MainForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			DialogResult ret;			

			if(DebugMode == true)
			{
				DebugMode = false;
			}

			//Close
			if( m_project != null && m_project.IsChanged() == true )
			{					
				ret = MessageBox.Show(
					string.Format(App.Resources.GetString("QUESTION_SAVEPROJECT"), m_project.Name), 
					App.Resources.GetString("MESSAGE_CAPTION_SAVE"), 
					MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Question);
				if(ret == DialogResult.Yes)
				{
					SaveProject();
				}
				
				if(ret == DialogResult.Cancel)
				{
					e.Cancel = true;
					return;
				}
			}
			
			//Ferme tous les fils
			foreach (System.Windows.Forms.Form frm in this.MdiChildren)
			{	
				frm.Close();
			}

			//Arrête le timer
			DebugTimerStop();

            //Ferme la communication
            App.Channel.Exit();
		}
									


		/// <summary>
		/// ControlMenu runs for every activation. After that, only the first matching branch (FBD
		/// program or synoptic) runs, and each branch ends with a toolbar relayout.
		/// </summary>
		private void MainForm_MdiChildActivate(object sender, System.EventArgs e)
		{
			ControlMenu();

			//Program file ?
			if(ActiveMdiChild is UIFBDProgram)
			{
				// The program's PLC becomes the current PLC, and the program is added to that
				// PLC's OpenPrograms only if it is not already there, so reactivating a window
				// adds no duplicates.
				this.CurrentPLC = (ActiveMdiChild as UIFBDProgram).Program.PLC;
				PLC plc = GetCurrentPLC();
				if(plc.OpenPrograms.Contains((ActiveMdiChild as UIFBDProgram).Program) == false)
				{
					plc.OpenPrograms.Add((ActiveMdiChild as UIFBDProgram).Program);
				}

				// Re-uses the toolbar handler with a null sender; it only reads e.Button, so this
				// selects the Move tool each time a program window is activated.
				tlbProgram_ButtonClick(null, new ToolBarButtonClickEventArgs(this.tlbMove));

				// Zoom is a factor, shown as a percentage: 1.5 becomes "150%".
				this.m_cmbZoom.Text = ((ActiveMdiChild as UIFBDProgram).Zoom * 100).ToString() + "%";

				// Looks for the PLC node whose Tag is this PLC, then for the program node under
				// it. The trouve flag lets the inner match also stop the outer loop.
				bool trouve = false;
				foreach (System.Windows.Forms.TreeNode item in this.m_projectNode.Nodes)
				{
					if(item is PLCNode && (item as PLCNode).Tag == plc)
					{
						foreach (System.Windows.Forms.TreeNode item3 in (item as PLCNode).ProgramsNode.Nodes)
						{
							if((item3 as ProgramNode).Tag == (ActiveMdiChild as UIFBDProgram).Program)
							{
								this.trwExplorer.SelectedNode = item3;
								trouve = true;
								break;
							}
						}
					}

					if(trouve == true)
					{
						break;
					}
				}

				this.MainForm_Resize(null, null);
				return;
			}

			//synoptique ?
			if(ActiveMdiChild is UISynoptic)
			{
				UISynoptic synoptic = (ActiveMdiChild as UISynoptic);
				double scale = synoptic.GetScale();

				mnu_SynopticZoom50.Checked = false;
				mnu_SynopticZoom75.Checked = false;
				mnu_SynopticZoom100.Checked = false;
				mnu_SynopticZoom150.Checked = false;
				mnu_SynopticZoom200.Checked = false;
				// The comparisons are exact. Any scale other than 0.5, 0.75, 1.5 or 2.0 (for
				// example 1.25) checks the 100% item.
				if(scale == 0.5)
				{
					this.mnu_SynopticZoom50.Checked = true;
				}
				else if(scale == 0.75)
				{
					this.mnu_SynopticZoom75.Checked = true;
				}
				else if(scale == 1.5)
				{
					this.mnu_SynopticZoom150.Checked = true;
				}
				else if(scale == 2.0)
				{
					this.mnu_SynopticZoom200.Checked = true;
				}
				else
				{
					this.mnu_SynopticZoom100.Checked = true;
				}

				SynopticGridButtons(synoptic);
				this.MainForm_Resize(null, null);
				return;
			}

			this.MainForm_Resize(null, null);
		}

		// Apart, because the synoptic's canvas is a WPF type: the handler above runs for every child window, also where
		// WPF does not load (Mono).
		private void SynopticGridButtons(UISynoptic synoptic)
		{
				tlbDesShowGrid.Pushed = synoptic.SynopticContainer.ContainerCanvas.ShowGrid;
				tlbDesSnap.Pushed = synoptic.SynopticContainer.ContainerCanvas.Snap;
		}

		/// <summary>
		/// Uses fixed pixel positions. With the program toolbar shown, tlb is 170 wide, tlbProgram
		/// starts at tlb.Right and takes the rest of panTop (800 wide gives 630), and tlbDebug
		/// moves to 394. Otherwise tlb spans panTop and tlbDebug sits at 170.
		/// </summary>
		private void MainForm_Resize(object sender, System.EventArgs e)
		{
			if(tlbProgram.Visible == true)
			{
				tlb.Width = 170;
				tlbProgram.Left = tlb.Right;
				tlbProgram.Width = this.panTop.Width - tlb.Width;
			}
			else
			{
				tlb.Width = panTop.Width;
			}

			if(tlbProgram.Visible == true)
			{
				this.tlbDebug.Left = 394;
			}
			else
			{
				this.tlbDebug.Left = 170;
			}

			if(tlbSynopticDesigner.Visible == true)
			{
				this.tlbSynopticDesigner.Left = 170;
			}
		}

		private void panLeft_Resize(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// One handler serves the four layout menu items and tells them apart by sender. Any other
		/// sender does nothing.
		/// </summary>
		private void m_mnuWindows_Click(object sender, System.EventArgs e)
		{
			if( sender == m_mnuCascade)
			{
				this.LayoutMdi(System.Windows.Forms.MdiLayout.Cascade);

				return;
			}

			if( sender == m_mnuTileHorizontal)
			{
				this.LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal);
				return;
			}

			if( sender == m_mnuTileVertical)
			{
				this.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical);
				return;
			}

			if( sender == m_mnuArrangeIcons)
			{
				this.LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons);
				return;
			}
		}

		/// <summary>
		/// Does nothing unless the active child is an FBD program. Move, Connect and Info act as a
		/// group: the clicked one is pushed, the other two are released, and the editor's Operation
		/// follows. The variable buttons just trigger the matching menu items.
		/// </summary>
		private void tlbProgram_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if(this.ActiveMdiChild is UIFBDProgram)
			{
				if(e.Button == this.tlbMove)
				{
					this.tlbMove.Pushed = true;
					this.tlbConnect.Pushed = false;
					this.tlbInfo.Pushed = false;
					(ActiveMdiChild as UIFBDProgram).Operation = RalroVio.Controls.FBD.Operations.OP_MOVE;
				}
				else if(e.Button == this.tlbConnect)
				{
					this.tlbConnect.Pushed = true;
					this.tlbMove.Pushed = false;
					this.tlbInfo.Pushed = false;
					(ActiveMdiChild as UIFBDProgram).Operation = RalroVio.Controls.FBD.Operations.OP_CONNECT;
				}
				else if(e.Button == this.tlbInfo)
				{
					this.tlbInfo.Pushed = true;
					this.tlbMove.Pushed = false;
					this.tlbConnect.Pushed = false;
					(ActiveMdiChild as UIFBDProgram).Operation = RalroVio.Controls.FBD.Operations.OP_INFO;
				}
	
				if(e.Button == this.tlbLocalVariables)
				{			
					this.m_mnuPLCLocalProgramVariables.PerformClick();
				}
				if(e.Button == this.tlbGlobalVariables)
				{		
					this.m_mnuPLCGlobalVariables.PerformClick();
				}

				// The grid options copy the button's current Pushed state into the editor.
				if(e.Button == this.tlbDrawGrid)
				{			
					(ActiveMdiChild as UIFBDProgram).DrawGrid = this.tlbDrawGrid.Pushed;
				}
                if (e.Button == this.tlbDrawRunGrid)
                {
                    (ActiveMdiChild as UIFBDProgram).DrawRunGrid = this.tlbDrawRunGrid.Pushed;
                }
			}
		}


		/// <summary>
		/// Casts the active child without a type check, so it depends on an FBD program window
		/// being active. Resources are reloaded after the dialog closes.
		/// </summary>
		private void m_mnuPLCLocalProgramVariables_Click(object sender, System.EventArgs e)
		{
			//Edition des variables locales du programme actif
			Program program;
			program = (ActiveMdiChild as UIFBDProgram).Program;

			PLCSketch.UI.UIVariables uivariables = new PLCSketch.UI.UIVariables(
				program.Variables,
				program,				
				UIVariables.Filter.ALL,
				string.Format(App.Resources.GetString("STRING_LOCALVARIABLES"), program.Name), true);
			uivariables.ShowDialog(this);
			LoadResources();
		}
		/// <summary>
		/// Edits the project's shared variables, then repaints the active child so it shows the
		/// changes.
		/// </summary>
		private void m_mnuGlobalVariables_Click(object sender, System.EventArgs e)
		{
			PLCSketch.UI.UIVariables uivariables = new PLCSketch.UI.UIVariables(m_project.SharedVariables.Variables, 
				m_project, 
				UIVariables.Filter.ALL, 
				App.Resources.GetString("STRING_GLOBALPROJECTVARIABLES"), 
				true);
			uivariables.ShowDialog(this);
			if (ActiveMdiChild != null)
				ActiveMdiChild.Refresh();
		}

		private void m_mnuStructures_Click(object sender, System.EventArgs e)
		{
			UIStructures uistructures = new UIStructures(m_project);
			uistructures.ShowDialog(this);
			if (ActiveMdiChild != null)
				ActiveMdiChild.Refresh();
		}

		/// <summary>
		/// The exchange editor gets the current PLC cast to DDCCompact, which is null for other PLC
		/// types. All the follow-up work runs only when the dialog returns OK.
		/// </summary>
		private void m_mnuPLCExchangeArea_Click(object sender, System.EventArgs e)
		{
			UIExchangeVariables2 uiexchange = new UIExchangeVariables2(GetCurrentPLC() as DDCCompact);
			if(uiexchange.ShowDialog(this) == DialogResult.OK)
			{
				PLC myplc = GetCurrentPLC();
				// Every other DDCCompact with more than one board has its boards resynchronised
				// with the edited PLC, and then its master exchange is resynchronised too.
				foreach (PLC item in App.CurrentProject.PLCs)
				{
					if(item != myplc)
					{
						if(item is DDCCompact && item.Boards.Count > 1)
						{
							// i reaches 1 only on the first board, because the continue skips the
							// trailing increment. After that it grows by two per board, so only
							// the first board is skipped.
							int i = 0;
							foreach (SmartBoard board in item.Boards)
							{
								i++;
								if(i == 1) continue;
								if(board is MLSmartBoardGeneric)
								{
									DDCCompact ddcslave = (board as MLSmartBoardGeneric).GetPLCLinked();
									if(ddcslave != null && ddcslave == myplc)
									{
										(board as MLSmartBoardGeneric).SynchroExchange(ddcslave);
									}
								}
								
								if (board is SmartBoardCOMEx)
								{
									// Inside a COM extension board, each sub-board linked to the
									// edited PLC is resynchronised too.
									foreach (SmartBoard comboard in (board as SmartBoardCOMEx).Boards)
									{
										DDCCompact complc = (comboard as MRSmartBoardGeneric).GetPLCLinked();
										if(complc != null && complc == myplc)
										{
											(comboard as MRSmartBoardGeneric).SynchroExchange(complc);
										}
									}
								}
								i++;
							}
							(item as DDCCompact).SynchroMasterExchange();
						}
					}
				}

				// synchronisation sur la liste des variables d'échange
				foreach(XExchangeIOVariable myxexvar in uiexchange.m_ModifiedVariables)
				{
					// Applies each variable the dialog reports as modified to the current PLC.
					CurrentPLC.AdjustChanges(myxexvar, false);
				}
				
				// retirer de la table des
				// variables référencée dans le programme de l'automate courant
				// les variables dont le type est plus valide
				CurrentPLC.RemoveVariableProgramReference(uiexchange.m_RemovedVariables);

				// Assigning CurrentPLC to itself just after raising m_forceCurrentPLC runs the
				// property setter again for the unchanged PLC.
				this.m_forceCurrentPLC = true;
				CurrentPLC = CurrentPLC;
				if (ActiveMdiChild != null)
					ActiveMdiChild.Refresh();
			}
		}


		/// <summary>
		/// Edits the current PLC's own variables with the ALLMEMORY filter, then reloads resources
		/// and repaints the active child.
		/// </summary>
		private void m_mnuPLCGlobalVariables_Click(object sender, System.EventArgs e)
		{
			PLC plc = GetCurrentPLC();
			PLCSketch.UI.UIVariables uivariables = new PLCSketch.UI.UIVariables(plc.Variables, plc, UIVariables.Filter.ALLMEMORY,
				string.Format(App.Resources.GetString("STRING_GLOBALPLCVARIABLES"), plc.Name), true);
			uivariables.ShowDialog(this);
			LoadResources();
			if (ActiveMdiChild != null)
				ActiveMdiChild.Refresh();
		}

		/// <summary>
		/// Runs only after the user confirms. The output window is cleared and a timestamped start
		/// line is logged. Then the channel is opened with App.ConnectionType, and StartPrograms is
		/// called before the OK line.
		/// </summary>
		private void m_mnuPLCRun_Click(object sender, System.EventArgs ev)
		{
			if(MessageBox.Show(ResStrings.QUESTION_RUNPROGRAMS, 
					ResStrings.CAPTION_RUNPROGRAMS, 
					MessageBoxButtons.YesNo, 
					MessageBoxIcon.Question) == DialogResult.Yes)
			{
				PLC plc = GetCurrentPLC();
				try
				{
					App.OutputWindow.Text = "";
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_RUN_START"),
						DateTime.Now.ToLongTimeString() ) );
				
					App.Channel.Open(App.ConnectionType);
					plc.StartPrograms();
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_RUN_OK"),
						DateTime.Now.ToLongTimeString() ) );
				}
				catch(LorleLor.IO.IOException ex)
				{
					App.OutputComChannelError(ex, plc);
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_RUN_BAD"),
						DateTime.Now.ToLongTimeString() ) );
					
				}
				catch
				{
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_RUN_BAD"),
						DateTime.Now.ToLongTimeString() ) );
				}
				finally
				{
					// The channel is closed on every path, including when Open itself threw.
					App.Channel.Close();
				}
			}
		}

		/// <summary>
		/// Mirrors Run, except that the OK line is logged right after the channel opens and before
		/// StopPrograms. A failure in StopPrograms therefore shows the OK line followed by the
		/// STOP_BAD line.
		/// </summary>
		private void m_mnuPLCStop_Click(object sender, System.EventArgs ev)
		{
			if(MessageBox.Show(ResStrings.QUESTION_STOPPROGRAMS, 
					ResStrings.CAPTION_STOPPROGRAMS, 
					MessageBoxButtons.YesNo, 
					MessageBoxIcon.Question) == DialogResult.Yes)
			{
				PLC plc = GetCurrentPLC();
				try
				{
					App.OutputWindow.Text = "";
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_STOP_START"),
						DateTime.Now.ToLongTimeString() ) );
				
					App.Channel.Open(App.ConnectionType);
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_STOP_OK"),
						DateTime.Now.ToLongTimeString() ) );

					plc.StopPrograms();
				}
				catch(LorleLor.IO.IOException ex)
				{
					App.OutputComChannelError(ex, plc);
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_STOP_BAD"),
						DateTime.Now.ToLongTimeString() ) );
					
				}
				catch
				{
					App.AddOutputString( 
						string.Format( 
						App.Resources.GetString("STRING_STOP_BAD"),
						DateTime.Now.ToLongTimeString() ) );
				}
				finally
				{
					// Closes the channel whether stopping succeeded or failed.
					App.Channel.Close();
				}
			}
		}
		#endregion
	}
}
