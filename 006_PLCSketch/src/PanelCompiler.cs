/*
 * Turns an operator panel into download data and then writes that data to the panel through
 * App.Channel. Compile or Compile2 must run first. CreateEUs builds the EU list, and CreateTree
 * gives node addresses in three passes over the tree: addresses, then links and buffers, then
 * strings. CreateTree also collects the exported nodes into a sorted list and fills the string and
 * bitmap allocators. Download or Download2 then uses those fields to write the configuration to
 * internal EEPROM and the nodes, strings, EUs and bitmaps to external EEPROM. The plain variants
 * report to an optional text box and the App progress bar, and the "2" variants report through the
 * wizard form's delegates.
 */
namespace PLCSketch
{
	using System;
	using System.Collections;
	using System.Windows.Forms;

	using LorleLor.IO;
	using System.IO;

	using System.Text;

	public class PanelCompiler
	{
		/// <summary>
		/// EU list returned by OperatorPanel.CreatePanelEUs. It is cleared at the start of each
		/// compile. The download loops write its entries in list order, so an entry's position
		/// decides its EU slot. GetEU searches it.
		/// </summary>
		private ArrayList mEUsarray = null;
		/// <summary>
		/// Collects the node strings during the third tree pass. Each CreateTree call replaces it.
		/// Its buffer is written byte for byte from STRING_ADDRESS.
		/// </summary>
		private StringAllocator  mstringAllocator;
		/// <summary>
		/// Receives node bitmaps during the second tree pass. The offsets it returns are added to
		/// BITMAP_ADDRESS, and its buffer is written from that same base.
		/// </summary>
		private BitmapAllocator mbitmapAllocator;
		/// <summary>
		/// Optional output box. While it is null, AddOutputString writes nothing, so the non-wizard
		/// methods run silently.
		/// </summary>
		public TextBox txtOutput = null;

		// Array contenente le caratteristiche dei singoli nodi da scrivere
        private ArrayList mitemdata = null;

		/// <summary>
		/// Static, so it is shared by every PanelCompiler. It holds the panel passed to the most
		/// recent Compile or Compile2 call.
		/// </summary>
		public static OperatorPanel CompilingPanel = null;

		public PanelCompiler()
		{
		}


		/// <summary>
		/// Metodo pubblico di compilazione del panel
		/// Il panel deve prima di questo essere stato Inizializzato
		/// </summary>
		/// <param name="panel"></param>
		public void Compile(OperatorPanel panel) {

			// Set before any compile step runs, so it already refers to this panel while the tree
			// passes execute.
			CompilingPanel = panel;			
			if(txtOutput != null) {
				txtOutput.Text = "";
			}
			// Cleared so that, if CreatePanelEUs throws, no EU list from an earlier panel stays
			// behind.
			mEUsarray = null;
			// The EU list is built before the tree. An ApplicationException from the EU size check
			// propagates out of Compile and CreateTree never runs.
			this.CreateEUs(panel);
			this.CreateTree(panel);

			

		}




		/// <summary>
		/// Metodo pubblico di compilazione del panel
		/// Il panel deve prima di questo essere stato Inizializzato
		/// </summary>
		/// <param name="panel"></param>
		public void Compile2(OperatorPanel panel, PLCSketch.UI.UIDownloadDisplayWizard form) {
			// Same sequence as Compile, but with progress and messages sent to the wizard form
			// instead of the text box.
			CompilingPanel = panel;			
			mEUsarray = null;
			this.CreateEUs2(panel, form);
			this.CreateTree2(panel, form);
		}



		/// <summary>
		/// Metodo pubblico di scaricamento del panel compilato
		/// </summary>
		/// <param name="panel"></param>
		public void Download(OperatorPanel panel) {

			// calcola la percentuale di progresso del download
			float onepercent = 100f/((panel.ConfigurationDownload?5:0) + (panel.MenuDownload?mitemdata.Count:0) + (panel.EUsDownload?mEUsarray.Count:0) + (panel.StringsDownload?5:0) + (panel.BitmapDownload?5:0));
			// The denominator counts the steps of each enabled part. Configuration, strings and
			// bitmaps count five steps each, each node counts one and each EU counts one. For
			// example, with all parts on, 20 nodes and 10 EUs, the total is 5+20+10+5+5 = 45, so
			// one step is about 2.22 and the bar reaches 100 after the last part.
			float currentpercent = 0;

            // Cleared so that an abort from an earlier run does not stop this one. The node,
            // string and EU loops check the flag after each write and throw
            // UserInterruptException.
            App.Abort = false;
			App.SetAction(App.Resources.GetString("ACTION_DOWNLOAD"));
			// The outer try catches failures to open the port. The inner try catches errors during
			// the writes and always closes the channel.
			try {
				App.SetProgress(currentpercent);
				AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_OPENCHANNEL"),mitemdata.Count));
				App.Channel.Open(App.ConnectionType);
				try {
					// scarica la configurazione
					if(panel.ConfigurationDownload) {
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_CONFIGURATIONWRITE"));
						
						// The screen-saver address is the default node's address, or the root's
						// address when there is no default. It is set before CalcCRC runs and
						// before Configuration is written.
						BaseNode defaultnode = panel.GetDefaultNode();
						if(defaultnode != null) {
							panel.ScreenSaverNodeAddress = defaultnode.MyAddress;
						} else {
							panel.ScreenSaverNodeAddress = panel.RootToDownload.MyAddress;
						}

						panel.CalcCRC();
						// The target address is CFG_ADDRESS with WriteProtection shifted into bits
						// 8 and up. For example, a WriteProtection of 1 ORs in 0x100.
						App.Channel.WritePanelInternalEEPROM(panel.Code,OperatorPanel.CFG_ADDRESS|((uint)panel.WriteProtection<<8),panel.Configuration);
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_CONFIGURATIONWRITECOMPLETE"));
						App.SetProgress(currentpercent);
						Application.DoEvents();
						currentpercent = currentpercent + 5 * onepercent;
					
					}


					// scarica il menu
					if(panel.MenuDownload) {
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_NODESWRITE"));
	
						foreach(BaseNode node in mitemdata) {
							// StringAddress held an offset into the string buffer from the third
							// pass. The base is added on the node itself, so the stored value
							// becomes absolute, and the checksum below is computed after this
							// change.
							node.StringAddress = (ushort)(node.StringAddress + OperatorPanel.STRING_ADDRESS);
							node.CalcCheckSum();
							// Only the first NodeLenToWrite bytes of ConfigurationBuffer are sent.
							byte[] realbuffer = new byte[node.NodeLenToWrite];
							Array.Copy(node.ConfigurationBuffer,realbuffer,node.NodeLenToWrite);
							App.Channel.WritePanelExternalEEPROM(panel.Code,node.MyAddress + (OperatorPanel.NODES_ADDRESS & 10485760u),realbuffer);
							App.SetProgress(currentpercent);
							currentpercent = currentpercent + onepercent;
							Application.DoEvents();
                            if (App.Abort) throw new UserInterruptException();
						}

						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_NODESWRITECOMPLETED"));
					}

					// Reused as a byte offset in the string and bitmap loops and as a slot index
					// in the EU loop.
					int current = 0;

					// scarica le stringhe
					if(panel.StringsDownload) {
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_STRINGSWRITE"));
						byte[] str = mstringAllocator.GetBuffer(true);
						
						// The strings go out in 40-byte writes. For a 100-byte buffer, writes land
						// at offsets 0, 40 and 80. The last copy moves only 20 bytes, but the
						// whole 40-byte array is still sent, so its tail keeps bytes from the
						// previous chunk.
						byte[] tempstr = new byte[40];
						current = 0;
						while(current < str.Length) {
							Array.Copy(str,current,tempstr,0,Math.Min(tempstr.Length,str.Length - current));
							App.Channel.WritePanelExternalEEPROM(panel.Code,(uint)(current + OperatorPanel.STRING_ADDRESS),tempstr);
                            current += tempstr.Length;
                            if (App.Abort) throw new UserInterruptException();
                        }

						App.SetProgress(currentpercent);
						Application.DoEvents();
						// The strings count as five progress steps whatever their size, matching
						// the denominator above.
						currentpercent = currentpercent + 5 * onepercent;
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_STRINGSWRITECOMPLETED"));
					}

					// scarica gli eu
					if(panel.EUsDownload) {
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_EUSWRITE"));
						current = 0;

						foreach(PanelEU eu in mEUsarray)  {
							
							eu.CalcBuffer();
							// EU number i is written at EU_ADDRESS's upper 16 bits ORed with
							// EUsAddress + i*EU_LEN. For example, the fourth EU (i = 3) lands
							// 3*EU_LEN bytes past EUsAddress.
							App.Channel.WritePanelExternalEEPROM(panel.Code,(uint)((OperatorPanel.EU_ADDRESS & 0xFFFF0000) | (panel.EUsAddress + (current * OperatorPanel.EU_LEN))),eu.m_buffer);
							App.SetProgress(currentpercent);
							currentpercent += onepercent;
							Application.DoEvents();
                            if (App.Abort) throw new UserInterruptException();

							current ++;
						}

						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_EUSWRITECOMPLETED"));
					}

					// scarica le bitmap
					if(panel.BitmapDownload) {
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_BITMAPSWRITE"));
						byte[] bmp = mbitmapAllocator.GetBuffer();

						// The chunk size is at most 40. A bitmap buffer shorter than 40 bytes goes
						// out in one write of exactly its length, and an empty buffer causes no
						// write at all.
						byte[] tempbmp = new byte[Math.Min(40,bmp.Length)];
						current = 0;
						while(current < bmp.Length) {
							Array.Copy(bmp,current,tempbmp,0,Math.Min(tempbmp.Length,bmp.Length - current));
                            App.Channel.WritePanelExternalEEPROM(panel.Code, (uint)(current + OperatorPanel.BITMAP_ADDRESS), tempbmp);
							Application.DoEvents();
							current += tempbmp.Length;
						}

						App.SetProgress(currentpercent);
						Application.DoEvents();
						currentpercent = currentpercent + 5 * onepercent;
						AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_BITMAPSWRITECOMPLETED"));
					}


					AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_CLOSECHANNEL"));
					AddOutputString(App.Resources.GetString("UPLOAD_SUCCEDEED"));

				} catch(LorleLor.IO.IOException e) {
					// Specific channel error codes map to their own messages and any other code
					// gets the generic communication message. Nothing is rethrown, so the caller
					// sees a normal return either way.
					if((int)e.ErrorCode == -1073477088) {
						AddOutputString(String.Format(App.Resources.GetString("ERROR_DISPLAY_NOTCONNECTED"),panel.Code));
					} else if((int)e.ErrorCode == -1073477087) {
						AddOutputString(String.Format(App.Resources.GetString("ERROR_DISPLAY_CRCERROR"),panel.Code));
					} else if((int)e.ErrorCode == -1073477083) {
						AddOutputString(String.Format(App.Resources.GetString("ERROR_DISPLAY_ILLEGALADDRESS"),panel.Code));
					} else if((int)e.ErrorCode == -1073477082) {
						AddOutputString(String.Format(App.Resources.GetString("ERROR_DISPLAY_DEVICEBUSY"),panel.Code));
					} else {
						AddOutputString(String.Format(App.Resources.GetString("ERROR_DISPLAY_COMERROR"),panel.Code));
					}	
				} catch (UserInterruptException) {
					// A user abort only produces a message naming the panel. Parts already written
					// stay on the device.
					AddOutputString(String.Format(App.Resources.GetString("UPLOAD_CONTEXT_UPLOADINGPANEL"),panel.Name,panel.Code));
				} finally {
					// Closes the channel and resets progress however the writes ended. The outer
					// finally closes the channel again.
					App.Channel.Close();
					App.SetProgress(0);
					App.SetAction("");
				}

			} catch(LorleLor.IO.IOException e) {
				// Errors raised by Channel.Open are sorted into port busy, port error or cannot
				// open, and each is followed by the failure message.
				if((int)e.ErrorCode == -1073477120) {
					AddOutputString(String.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTBUSY"),App.Channel.Port));
				} else if((int)e.ErrorCode == -1073477119) {
					AddOutputString(String.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTERROR"),App.Channel.Port));
				} else {
					AddOutputString(String.Format(App.Resources.GetString("COMUNICATION_ERROR_CANNOTOPEN"),App.Channel.Port));
				}
				AddOutputString(App.Resources.GetString("UPLOAD_FAILED"));
			} catch (ApplicationException) {
				AddOutputString(App.Resources.GetString("UPLOAD_FAILED"));
			} finally {
				App.SetProgress(0);
				App.SetAction("");
				App.Channel.Close();
			}
		}


		/// <summary>
		/// Metodo pubblico di scaricamento del panel compilato
		/// </summary>
		/// <param name="panel"></param>
		public void Download2(OperatorPanel panel, PLCSketch.UI.UIDownloadDisplayWizard form) {

			
			// Progress here follows fixed milestones: 10 at the start, 20 after the configuration,
			// 60 after the nodes, 80 after the strings and 100 at the end. The nodes share 40
			// points and the EUs share 20.
			int Progress = 10;

            App.Abort = false;
            form.Invoke(form.ProgressStep, App.Resources.GetString("ACTION_DOWNLOAD"),Progress);
			try {
				App.Channel.Open(App.ConnectionType);
				// Unlike Download, this version ignores the panel's per-part download flags. It
				// always writes the configuration, nodes, strings and EUs, and writes no bitmaps.
				try {
					// scarica la configurazione
					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_CONFIGURATIONWRITE"),Progress);
					BaseNode defaultnode = panel.GetDefaultNode();
					if(defaultnode != null) {
							panel.ScreenSaverNodeAddress = defaultnode.MyAddress;
					} else {
						panel.ScreenSaverNodeAddress = panel.RootToDownload.MyAddress;
					}
					panel.CalcCRC();
					App.Channel.WritePanelInternalEEPROM(panel.Code,OperatorPanel.CFG_ADDRESS|((uint)panel.WriteProtection<<8),panel.Configuration);
					Progress = 20;
					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_CONFIGURATIONWRITE"),Progress);
						
						
					// scarica il menu
					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_NODESWRITE"),Progress);
					

					// Integer division spreads the 40 points over the nodes. With 30 nodes each
					// adds 1, so the bar reaches 50 before it is set to 60. With more than 40
					// nodes each adds 0.
					int onepercent = mitemdata.Count > 0 ? 40/mitemdata.Count : 0;
					foreach(BaseNode node in mitemdata) {
						node.StringAddress = (ushort)(node.StringAddress + OperatorPanel.STRING_ADDRESS);
						node.CalcCheckSum();
						byte[] realbuffer = new byte[node.NodeLenToWrite];
						Array.Copy(node.ConfigurationBuffer,realbuffer,node.NodeLenToWrite);
						App.Channel.WritePanelExternalEEPROM(panel.Code,node.MyAddress + (OperatorPanel.NODES_ADDRESS & 10485760u),realbuffer);
						Progress = Progress + onepercent;
						form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_NODESWRITE"),Progress);

                        if (App.Abort) throw new UserInterruptException();
                    }

					// Set to a fixed value so that the rounding in the node loop does not carry
					// over into the next phase.
					Progress = 60;
					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_NODESWRITECOMPLETED"),Progress);

					int i = 0;
					// scarica le stringhe

					form.Invoke(form.ProgressStep,App.Resources.GetString("MESSAGE_DISPLAY_STRINGSWRITE"), Progress);
					byte[] str = mstringAllocator.GetBuffer(true);
						
					byte[] tempstr = new byte[40];
					i = 0;
					while(i< str.Length) {
						Array.Copy(str,i,tempstr,0,Math.Min(tempstr.Length,str.Length - i));
						App.Channel.WritePanelExternalEEPROM(panel.Code,(uint)(i+OperatorPanel.STRING_ADDRESS),tempstr);
						i += tempstr.Length;
                        if (App.Abort) throw new UserInterruptException();
                    }

					Progress = 80;
					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_STRINGSWRITECOMPLETED"),Progress);

					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_EUSWRITE"),Progress); 
					i = 0;
					// Same scheme for the EUs with 20 points. For example, 7 EUs give 2 points
					// each, so the bar moves from 80 to 94 and then to 100.
					int onepercentstep = mEUsarray.Count > 0 ? 20/mEUsarray.Count : 0;
					foreach(PanelEU eu in mEUsarray)  {
							
						eu.CalcBuffer();
						App.Channel.WritePanelExternalEEPROM(panel.Code,(uint)((OperatorPanel.EU_ADDRESS & 0xFFFF0000) | (panel.EUsAddress + (i * OperatorPanel.EU_LEN))),eu.m_buffer);
						Progress = Progress + onepercentstep;
						form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_EUSWRITE"),Progress);
                        if (App.Abort) throw new UserInterruptException();

						i ++;
					}

					form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_EUSWRITECOMPLETED"),Progress);

					Progress = 100;

					form.Invoke(form.ProgressStep, App.Resources.GetString("UPLOAD_SUCCEDEED"), Progress);

				} catch(LorleLor.IO.IOException e) {
					if((int)e.ErrorCode == -1073477088) {
						// Only the not-connected and generic errors include the panel code in the
						// message sent to ErrorStep.
						form.Invoke(form.ErrorStep, String.Format(App.Resources.GetString("ERROR_DISPLAY_NOTCONNECTED"),panel.Code));
					} else if((int)e.ErrorCode == -1073477087) {
						form.Invoke(form.ErrorStep, App.Resources.GetString("ERROR_DISPLAY_CRCERROR"));
					} else if((int)e.ErrorCode == -1073477083) {
						form.Invoke(form.ErrorStep, App.Resources.GetString("ERROR_DISPLAY_ILLEGALADDRESS"));
					} else if((int)e.ErrorCode == -1073477082) {
						form.Invoke(form.ErrorStep, App.Resources.GetString("ERROR_DISPLAY_DEVICEBUSY"));
					} else {
						form.Invoke(form.ErrorStep, String.Format(App.Resources.GetString("ERROR_DISPLAY_COMERROR"),panel.Code));
					}	
				} catch (UserInterruptException) {
					form.Invoke(form.ErrorStep, App.Resources.GetString("UPLOAD_CONTEXT_UPLOADINGPANEL"));
				} finally {
					App.Channel.Close();
					// Resets the App progress bar and action text, which this method does not
					// otherwise use.
					App.SetProgress(0);
					App.SetAction("");
				}

			} catch(LorleLor.IO.IOException e) {
				if((int)e.ErrorCode == -1073477120) {
					form.Invoke(form.ErrorStep, String.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTBUSY"),App.Channel.Port));
				} else if((int)e.ErrorCode == -1073477119) {
					form.Invoke(form.ErrorStep, String.Format(App.Resources.GetString("COMUNICATION_ERROR_PORTERROR"),App.Channel.Port));
				} else {
					form.Invoke(form.ErrorStep, String.Format(App.Resources.GetString("COMUNICATION_ERROR_CANNOTOPEN"),App.Channel.Port));
				}
			} catch (ApplicationException) {
				form.Invoke(form.ErrorStep, App.Resources.GetString("UPLOAD_FAILED"));
			} finally {
				// The outer finally only closes the channel. The progress reset happens in the
				// inner finally, which runs only after Open succeeded.
				App.Channel.Close();
			}
		}


		/// <summary>
		/// Primo metodo di compilazione: parte dagli eus
		/// </summary>
		/// <param name="panel"></param>
		public void CreateEUs2(OperatorPanel panel, PLCSketch.UI.UIDownloadDisplayWizard form) {

			// The compile phase reports values from 0 to 10, and Download2 starts at 10, so one
			// bar covers both stages.
			form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_BEGINEXPORT"),0);

			// compila la lista degli eu
			form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_CREATEEUS"),0);
			mEUsarray = OperatorPanel.CreatePanelEUs(panel);
			form.Invoke(form.ProgressStep, String.Format(App.Resources.GetString("MESSAGE_DISPLAY_EUSCREATED"),mEUsarray.Count),2);

			// Capacity is the EU region size divided by the EU size, using integer division. For
			// example, a 1000-byte region with 16-byte EUs would hold 62.
			uint euslen = OperatorPanel.EU_MAXLEN / OperatorPanel.EU_LEN;
			if(mEUsarray.Count > euslen) {
				form.Invoke(form.ProgressStep, String.Format(App.Resources.GetString("MESSAGE_DISPLAY_EUSTOOMANY"),this.mEUsarray.Count,euslen),2);
				// Thrown after the message is shown. Compile2 does not catch it, so CreateTree2
				// does not run and the caller must handle it.
				throw new ApplicationException();
			}
		}

		/// <summary>
		/// Secondo metodo di compilazione: parte dal nodo radice
		/// </summary>
		/// <param name="panel"></param>
		public void CreateTree2(OperatorPanel panel, PLCSketch.UI.UIDownloadDisplayWizard form) {
			// New allocators for each compile, so strings and bitmaps from an earlier compile are
			// dropped.
			mstringAllocator = new StringAllocator();
			mbitmapAllocator = new BitmapAllocator();

			// compila la lista dei menu partendo dal nodo radice
			ushort nodeaddress = (ushort)((OperatorPanel.NODES_ADDRESS & 0xFFFF0000) | panel.RootAddress);
			mitemdata = new System.Collections.ArrayList(); // contiene tutti i codici dei nodi
			// The root takes the start address, and the first exported child of the root is placed
			// at that same value. The third pass adds only descendants of the root to mitemdata,
			// never the root itself.
			panel.RootToDownload.MyAddress = nodeaddress;

			form.Invoke(form.ProgressStep, App.Resources.GetString("MESSAGE_DISPLAY_BEGINCOMPILENODES"),3);
			// The passes must run in this order. The second pass reads the addresses set by the
			// first to fill in parent, brother and child links. The third pass gives string
			// offsets and collects the nodes.
			AllocateDisplayNodesRecursive(panel.RootToDownload,ref nodeaddress);
			AllocateDisplayNodesRecursive2(panel.RootToDownload,panel.CyclicMenu,true);
			AllocateDisplayNodesRecursive3(panel.RootToDownload,ref mitemdata, ref mstringAllocator);
			// ArrayList.Sort uses the nodes' own comparison, so the write order of the nodes
			// follows BaseNode's comparison.
			mitemdata.Sort();

			// Node capacity is the node region size divided by the node size, using integer
			// division. The check runs on the collected and sorted list.
			uint nodelen = OperatorPanel.NODES_MAXLEN / OperatorPanel.NODES_LEN;

			if(mitemdata.Count > nodelen) {
				form.Invoke(form.ProgressStep,String.Format(App.Resources.GetString("MESSAGE_DISPLAY_NODESTOOMANY"),mitemdata.Count,nodelen),3);
				throw new ApplicationException();
			}

			// Measured on GetBuffer(true), the same buffer that the download writes.
			int stringlen = mstringAllocator.GetBuffer(true).Length;

			if(stringlen > OperatorPanel.STRING_MAXLEN) {  
				form.Invoke(form.ProgressStep,String.Format(App.Resources.GetString("MESSAGE_DISPLAY_STRINGSTOOMANY"),stringlen,DisplayNode.STRING_MAXLEN),3);
				throw new ApplicationException();
			}

			// Progress jumps from 3 to 9 and then 10 once the nodes and strings have passed their
			// size checks.
			form.Invoke(form.ProgressStep, String.Format(App.Resources.GetString("MESSAGE_DISPLAY_NODECOMPILED"),mitemdata.Count),9);
			form.Invoke(form.ProgressStep, String.Format(App.Resources.GetString("MESSAGE_DISPLAY_STRINGCOMPILED"), mstringAllocator.GetBuffer(true).Length),10);				

		}


		/// <summary>
		/// Primo metodo di compilazione: parte dagli eus
		/// </summary>
		/// <param name="panel"></param>
		public void CreateEUs(OperatorPanel panel) {

			AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_BEGINEXPORT"));

			// compila la lista degli eu
			AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_CREATEEUS"));
			mEUsarray = OperatorPanel.CreatePanelEUs(panel);
			AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_EUSCREATED"),mEUsarray.Count));

			uint euslen = OperatorPanel.EU_MAXLEN / OperatorPanel.EU_LEN;
			if(mEUsarray.Count > euslen) {
				AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_EUSTOOMANY"),this.mEUsarray.Count,euslen));
				throw new ApplicationException();
			}
		}

		/// <summary>
		/// Secondo metodo di compilazione: parte dal nodo radice
		/// </summary>
		/// <param name="panel"></param>
		public void CreateTree(OperatorPanel panel) {
			// Same steps as CreateTree2, with messages sent to the text box instead of the wizard.
			mstringAllocator = new StringAllocator();
			mbitmapAllocator = new BitmapAllocator();

			// compila la lista dei menu partendo dal nodo radice
			ushort nodeaddress = (ushort)((OperatorPanel.NODES_ADDRESS & 0xFFFF0000) | panel.RootAddress);
			
			this.mitemdata = new System.Collections.ArrayList(); // contiene tutti i codici dei nodi
			
			panel.RootToDownload.MyAddress = nodeaddress;
			AddOutputString(App.Resources.GetString("MESSAGE_DISPLAY_BEGINCOMPILENODES"));
			AllocateDisplayNodesRecursive(panel.RootToDownload,ref nodeaddress);
			AllocateDisplayNodesRecursive2(panel.RootToDownload,panel.CyclicMenu,true);
			AllocateDisplayNodesRecursive3(panel.RootToDownload,ref mitemdata, ref mstringAllocator);
			// Sorted before the count check, in the same order the nodes are later written.
			mitemdata.Sort();


			uint nodelen = OperatorPanel.NODES_MAXLEN / OperatorPanel.NODES_LEN;

			if(mitemdata.Count > nodelen) {
				AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_NODESTOOMANY"),mitemdata.Count,nodelen));
				throw new ApplicationException();
			}

			int stringlen = mstringAllocator.GetBuffer(true).Length;

			// When the string buffer is too large, the message is shown and an
			// ApplicationException stops the compile after the nodes have already been collected.
			if(stringlen > OperatorPanel.STRING_MAXLEN) {  
				AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_STRINGSTOOMANY"),stringlen,DisplayNode.STRING_MAXLEN));
				throw new ApplicationException();
			}

			AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_NODECOMPILED"),mitemdata.Count));
			AddOutputString(String.Format(App.Resources.GetString("MESSAGE_DISPLAY_STRINGCOMPILED"), mstringAllocator.GetBuffer(true).Length));
		}


		/// <summary>
		/// Appends the text plus CRLF, then moves the caret to the end of the box.
		/// </summary>
		public void AddOutputString(string text) {
			if(txtOutput == null) return;
			txtOutput.AppendText(text + "\r\n");
			txtOutput.SelectionStart = txtOutput.Text.Length;
		}




		/// <summary>
		/// Metodo di supporto: assegna ricorsivamente gli indirizzi a tutti i nodi esportabili
		/// </summary>
		/// <param name="groupnode"></param>
		/// <param name="currentaddress"></param>
		public void AllocateDisplayNodesRecursive(BaseNode groupnode,ref ushort currentaddress) {
			// prima alloca tutti i nodi fratello di questo che non sono anche gruppo
			foreach(BaseNode currentnode in groupnode.Nodes) {
				// First pass. All exportable siblings get consecutive addresses before any of
				// their children. For example, siblings A and B of length 10 starting at 100 get
				// 100 and 110, and A's children start at 120.
				if(currentnode.IsExportable() ) {
					currentnode.MyAddress = currentaddress;
					currentaddress += (ushort)(currentnode.NodeLenToWrite);
				}
			}
			
			// poi alloca tutti gli eventuali nodi figli di questo fratello
			foreach(BaseNode currentnode in groupnode.Nodes) {
				// Only exportable nodes that have child nodes go deeper. A subtree under a
				// non-exportable node gets no addresses.
				if(currentnode.IsExportable() && currentnode.Nodes.Count > 0) {
					// casi particolari

					if(currentnode.ExportChilds() == 1) {
						// A node that exports exactly one child is switched to the PAGELIST view
						// type.
						currentnode.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
					}


					
					this.AllocateDisplayNodesRecursive(currentnode,ref currentaddress);
				}
			}
		}


		/// <summary>
		/// Second pass. For each exported node it sets the parent, left and right brother and
		/// first-child addresses, registers any bitmap, builds the node's buffer and then recurses.
		/// </summary>
		public void AllocateDisplayNodesRecursive2(BaseNode groupnode, bool circular, bool first) {
			// assegna gli indirizzi delle relazioni ai padri ed ai fratelli
			ushort parentaddress = groupnode.MyAddress;
			// Top-level nodes get parent address 0.
			if(first) parentaddress = 0;
			for(int i=0;i<groupnode.Nodes.Count;i++) {
				BaseNode node = (BaseNode)groupnode.Nodes[i];
				if(node.Export) {
					node.ParentAddress = parentaddress;
					// With siblings A, B and C and circular on, C's right brother is A and A's
					// left brother is C. With circular off, both of those ends are 0.
					if(!groupnode.IsLast(i)) {
						node.DXBrotherAddress = groupnode.GetNextNode(i).MyAddress;
					} else {
						if(circular) {
							node.DXBrotherAddress = groupnode.GetFirstNode().MyAddress;
						} else {
							node.DXBrotherAddress = 0;
						}
					}
					
					if(!groupnode.IsFirst(i)) {
						node.SXBrotherAddress = groupnode.GetPreviousNode(i).MyAddress;
					} else {
						if(circular) {
							node.SXBrotherAddress = groupnode.GetLastNode().MyAddress;
						} else {
							node.SXBrotherAddress = 0;
						}
					}

					if(node.Nodes.Count > 0 && node.IsExportable()) {
						// The child link points to the first child from GetFirstNode, or 0 when
						// there is none. A node that is not exportable always gets 0.
						BaseNode firstchild = ((BaseNode)groupnode.Nodes[i]).GetFirstNode();
						if(firstchild == null) {
							node.ChildAddress = 0;
						} else {
							node.ChildAddress = firstchild.MyAddress;
						}
					} else {
						node.ChildAddress = 0;
					}

					// la bitmapnode prevede il caricamento di un'immagine
					if(node is BitmapNode) {
						((BitmapNode)node).BitmapAddress = (ushort)(OperatorPanel.BITMAP_ADDRESS + this.mbitmapAllocator.AddBitmap(((BitmapNode)node).BitmapStream));
						((BitmapNode)node).BitmapLen = (byte)((BitmapNode)node).BitmapStream.Length;
					}
					
					// compila il buffer di scaricamento con gli eventuali indirizzi
					node.CreateBuffer(this);

					// Recursion comes after the node's bitmap has been registered and its buffer
					// built. The children of a node whose Export is false are never linked.
					AllocateDisplayNodesRecursive2(node,circular,false);

				}
			}
			
		}


		/// <summary>
		/// Third pass, depth first. Each exported node gets its string offset and length and is
		/// added to the list before its own children. Children of a node whose Export is false are
		/// skipped.
		/// </summary>
		public void AllocateDisplayNodesRecursive3(BaseNode groupnode, ref ArrayList itemdata, ref StringAllocator stringAllocator) {
			foreach(BaseNode node in groupnode.Nodes) {
				if(node.Export) {
					// alloca anche eventuali stringhe
					node.StringAddress = stringAllocator.AddString(node.String.TrimEnd());
					// The length is taken from the string with trailing spaces removed, the same
					// trimmed text given to the allocator.
					node.StringLen = (byte) node.String.TrimEnd().Length;
					itemdata.Add(node);
					if(node.Nodes.Count > 0) {
						AllocateDisplayNodesRecursive3(node,ref itemdata,ref stringAllocator);
					}
				}
			}
		}



		

		/// <summary>
		/// Linear search by UniqueCode that returns the first match, or null when no EU matches. It
		/// needs a compile to have filled mEUsarray first.
		/// </summary>
		public PanelEU GetEU(int code) {
			foreach(PanelEU h in mEUsarray) {
				if(h.UniqueCode == code) {
					return h;
				}
			}
			return null;
		}
		


		
	}
}
