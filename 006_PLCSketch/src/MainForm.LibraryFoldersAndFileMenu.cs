/*
 * Builds the module library tree from folders on disk and handles the project file menu.
 * LoadLibrary walks a directory recursively: each subfolder becomes a branch node, and each *.lib
 * file is loaded as a diagram and wrapped in a ModuleNode. Each level is then reordered by
 * SortLibraryNode from an optional sort.txt. LoadLibrary2 fills an existing node in the same way.
 * The menu handlers open a recent project, save, save as, print, close and exit, going through the
 * Project property and the LoadProject and SaveProject methods.
 */
using System;
using System.IO;
using System.Windows.Forms;
using LorleLor.IO;
using PLCSketch.Resources;
using PLCSketch.UI;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region HANDLERS

		/// <summary>
		/// With flat set, the folder itself gets no node, so its subfolders and .lib files go
		/// straight into nodes. Subfolders are always recursed with flat false, so only this first
		/// level is flattened. m_usernode is assigned only while it is still null, when the folder
		/// equals the user modules folder under the documents path.
		/// </summary>
		private void LoadLibrary(string librarydirectory, TreeNodeCollection nodes, bool flat)
		{
			// Estraggo la directory
			DirectoryInfo librarydir = new DirectoryInfo(librarydirectory);

			// Variabile di appoggio
			TreeNode librarynode = null;

			// Se sono cartelle concatenate le aggiungo direttamente
			if (flat)
			{
				// Cerco sempre come salvare il nodo della libreria utente
				if (m_usernode == null && librarydir.FullName == new DirectoryInfo(App.GetDocumentsPath() + @"\Libreria\Moduli Utente").FullName)
					m_usernode = librarynode;

				// Scorro tutte le sottodirectory
				ModuleNode modulenode;
				// Subfolder branches are added before the .lib files, so they come first unless
				// sort.txt moves them.
				foreach (DirectoryInfo libfolder in librarydir.GetDirectories())
					LoadLibrary(libfolder.FullName, nodes, false);

				// Scorro tutte le librerie
				foreach (FileInfo libfile in librarydir.GetFiles("*.lib"))
				{
					// Carico la libreria
					RalroVio.Controls.Diagram lib = RalroVio.Controls.Diagram.Load(libfile.FullName);
					// The diagram is named after the file without its extension, so Timer.lib
					// gives Timer.
					lib.Name = Path.GetFileNameWithoutExtension(libfile.Name);

					// Inserisco la libreria
					modulenode = new ModuleNode(lib);
					modulenode.FileName = libfile.FullName;
					modulenode.ImageIndex = lib.ImageIndex;
					modulenode.SelectedImageIndex = lib.ImageIndex;
					nodes.Add(modulenode);

					// Inserisco il tooltip
					if (lib is RalroVio.Controls.LibBlockDiagram)
						modulenode.ToolTipText = (lib as RalroVio.Controls.LibBlockDiagram).Help;
				}

				// The sort uses this folder's sort.txt on the same collection the contents were
				// just added to.
				SortLibraryNode(librarydirectory, nodes);
				return;
			}

			// Altrimenti creo il ramo dell'albero
			librarynode = new TreeNode(librarydir.Name);
			nodes.Add(librarynode);
			librarynode.ImageIndex = 0;
			librarynode.SelectedImageIndex = librarynode.ImageIndex;
			// The branch keeps the folder's full path in its Tag.
			librarynode.Tag = librarydir.FullName;

			// Cerco sempre come salvare il nodo della libreria utente
			if (m_usernode == null && librarydir.FullName == new DirectoryInfo(App.GetDocumentsPath() + @"\Libreria\Moduli Utente").FullName)
				m_usernode = librarynode;

			// Scorro tutte le sottodirectory
			ModuleNode modulenode2;
			foreach (DirectoryInfo libfolder in librarydir.GetDirectories())
				LoadLibrary(libfolder.FullName, librarynode.Nodes, false);

			// Scorro tutte le librerie
			foreach (FileInfo libfile in librarydir.GetFiles("*.lib"))
			{
				// Carico la libreria
				try 
				{
					// A .lib that fails to load or add is skipped by the empty catch below, so one
					// bad file does not stop the rest of the folder.
					RalroVio.Controls.Diagram lib = RalroVio.Controls.Diagram.Load(libfile.FullName);
					lib.Name = Path.GetFileNameWithoutExtension(libfile.Name);

					// Inserisco la libreria
					modulenode2 = new ModuleNode(lib);
					modulenode2.FileName = libfile.FullName;
					modulenode2.ImageIndex = lib.ImageIndex;
					modulenode2.SelectedImageIndex = lib.ImageIndex;
					librarynode.Nodes.Add(modulenode2);

					// Inserisco il tooltip
					if (lib is RalroVio.Controls.LibBlockDiagram)
						modulenode2.ToolTipText = (lib as RalroVio.Controls.LibBlockDiagram).Help;
				}
				catch{}
			}

			// Ordino i nodi
			SortLibraryNode(librarydirectory, librarynode.Nodes);
		}

		/// <summary>
		/// Adds into the given node instead of creating a branch. Subfolders still go through
		/// LoadLibrary with flat false, so each gets its own branch. Unlike LoadLibrary, this sets
		/// no tooltip and never touches m_usernode.
		/// </summary>
		private void LoadLibrary2(string librarydirectory, TreeNode node)
		{
			// Estraggo la directory
			DirectoryInfo librarydir = new DirectoryInfo(librarydirectory);

			// Variabile di appoggio
			TreeNode librarynode = node;
			
			// Scorro tutte le sottodirectory
			ModuleNode modulenode;
			foreach (DirectoryInfo libfolder in librarydir.GetDirectories())
				LoadLibrary(libfolder.FullName, librarynode.Nodes, false);

			// Scorro tutte le librerie
			foreach (FileInfo libfile in librarydir.GetFiles("*.lib"))
			{
				// Carico la libreria
				RalroVio.Controls.Diagram lib = RalroVio.Controls.Diagram.Load(libfile.FullName);
				lib.Name = Path.GetFileNameWithoutExtension(libfile.Name);

				// Inserisco la libreria
				modulenode = new ModuleNode(lib);
				modulenode.FileName = libfile.FullName;
				modulenode.ImageIndex = lib.ImageIndex;
				modulenode.SelectedImageIndex = lib.ImageIndex;
				librarynode.Nodes.Add(modulenode);
			}

			// Ordino i nodi
			SortLibraryNode(librarydirectory, librarynode.Nodes);
		}

		private void SortLibraryNode(string librarydirectory, TreeNodeCollection nodes)
		{
			// Ordino i nodi
			FileInfo sortfile = new FileInfo(librarydirectory + @"\sort.txt");
			if (sortfile.Exists)
			{
				StreamReader stream = new StreamReader(sortfile.FullName);
				string sortstring = stream.ReadLine();
				int index = 0;
				int index2;
				int relseindex = 0;
				// Each line is "name" or "name;image". Matching trims and ignores case, and
				// reading stops at end of file or at the first empty line. Each matched node moves
				// to the next position, starting at 0; names with no match are skipped and do not
				// advance it. Unlisted nodes end up after the listed ones, in their previous
				// order. Example: with A,B,C and the lines "c" then "a;3", C is removed at 2 and
				// inserted at 0, giving C,A,B. A is then removed at 1 and put back at 1 with image
				// 3.
				while (sortstring != null && sortstring != "")
				{
					string[] strings = sortstring.Split(new char[]{';'}, 2);
					index2 = 0;
					TreeNode relnode = null;
					foreach (TreeNode node in nodes)
					{
						if (node.Text.ToUpper().Trim() == strings[0].ToUpper().Trim())
						{
							relnode = node;
							relseindex = index2;
							break;
						}
						index2++;
					}
					if (relnode != null)
					{
						nodes.RemoveAt(relseindex);
						// Math.Min keeps the insert position within the collection, which has
						// shrunk by one after the removal.
						nodes.Insert(Math.Min(index, nodes.Count), relnode);
						if (strings.Length == 2)
						{
							// The image index is read as a decimal number.
							int imagindex = Convert.ToInt32(strings[1], 10); 
							relnode.ImageIndex = imagindex;
							relnode.SelectedImageIndex = imagindex;
						}
						index++;
					}
					sortstring = stream.ReadLine();
				}
				stream.Close();
			}
		}

		private void m_mnuLastProjects_Click(object sender, System.EventArgs e)
		{
			string filename = null;
			// The project path is the menu item's Tag. Items with empty text are ignored, and
			// nothing is loaded when the Tag is null.
			if (((System.Windows.Forms.MenuItem)sender).Text != "")
				filename = (string)((System.Windows.Forms.MenuItem)sender).Tag;
			if (filename != null)
				LoadProject(filename);
		}

		private void m_mnuSaveProject_Click(object sender, System.EventArgs e)
		{
			SaveProject();
		}

		private void m_mnuSaveAsProject_Click(object sender, EventArgs e)
		{
			try
			{
				SaveFileDialog save = new SaveFileDialog();
				save.Title = ResStrings.CAPTION_SAVEAS;
				save.InitialDirectory = App.CurrentProject.Path;
				save.Filter = ResStrings.STRING_PROJECTFILE + "(*.prj)|*.prj";
				save.FileName = App.CurrentProject.Name;
				if (save.ShowDialog(this) == DialogResult.OK)
				{
					DirectoryInfo savedir = new DirectoryInfo(Path.GetDirectoryName(save.FileName));
					// Save As refuses any folder that already holds a .prj file.
					if (savedir.GetFiles("*.prj").Length != 0)
						MessageBox.Show(ResStrings.ERROR_CANNOTSAVEAS_ALREADYEXISTS, ResStrings.CAPTION_SAVEAS, MessageBoxButtons.OK, MessageBoxIcon.Error);
					else
					{
						// Creo la nuova directory complessiva dell'applicativo
						DirectoryInfo savefullappdir = new DirectoryInfo(Path.GetDirectoryName(save.FileName) + @"\" + Path.GetFileNameWithoutExtension(save.FileName));
						// The copy goes into a new subfolder named after the chosen file, so
						// choosing D:\Work\New.prj gives D:\Work\New\New.prj. The steps run in
						// order: copy the files, rename the .prj, repoint the project path and
						// name, force a save, then clear the project and reload it from the new
						// file.
						savefullappdir.Create();
						// Copio tutti i file dalla directory dell'applicativo corrente a quella nuova
						FileSystem.CopyDirectory(new DirectoryInfo(App.CurrentProject.Path), savefullappdir.FullName, false);
						// Cambio il nome del progetto
						File.Move(savefullappdir.FullName + @"\" + App.CurrentProject.Name + ".prj", savefullappdir.FullName + @"\" + Path.GetFileNameWithoutExtension(save.FileName) + ".prj");
						// Resetto il punto dell'applicativo
						App.CurrentProject.Path = savefullappdir.FullName;
						// Modifico il nome del progetto
						Project.Name = Path.GetFileNameWithoutExtension(save.FileName);
						// Resetto la variabile di stato
						Project.IsAbsolutelyChanged = true;
						// Forzo il salvataggio
						SaveProject();
						// Annullo il progetto
						Project = null;
						// Ricarico il progetto
						LoadProject(savefullappdir.FullName + @"\" + Path.GetFileNameWithoutExtension(save.FileName) + ".prj");
					}
				}
			}
			catch
			{
				// Any exception in the dialog, copy, rename, save or reload ends here with one
				// message. Steps already done are not undone.
				MessageBox.Show(ResStrings.ERROR_CANNOTSAVEAS, ResStrings.CAPTION_SAVEAS, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void m_mnuPrintProject_Click(object sender, System.EventArgs e)
		{
			// The print selection dialog works on the current project and is modal.
			UIPrintSelection uips = new UIPrintSelection(m_project);
			uips.ShowDialog();
		}

		private void m_mnuCloseProject_Click(object sender, EventArgs e)
		{
			Cursor = Cursors.WaitCursor;
			// DoEvents lets the wait cursor paint before the project is cleared on the UI thread.
			Application.DoEvents();
			Project = null;
			Application.DoEvents();
			Cursor = Cursors.Arrow;
		}

		private void m_mnuExit_Click(object sender, System.EventArgs e)
		{
			// Debug mode is switched off before the project is cleared and the channel is exited.
			// The form is closed last.
			if (DebugMode)
				DebugMode = false;
			Cursor = Cursors.WaitCursor;
			Application.DoEvents();
			Project = null;
			Cursor = Cursors.Arrow;
			App.Channel.Exit();
			Close();
		}
		#endregion
	}
}
