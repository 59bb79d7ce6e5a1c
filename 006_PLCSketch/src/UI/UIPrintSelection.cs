/*
 * Shows a check-box tree of everything a PLC project can print and then prints the checked items
 * through a print preview. The tree covers the project cover, the index, and for each PLC a cover,
 * I/O tables, programs and their diagrams. The constructor builds the tree from the project and
 * tags each node with a PrintState; OK copies the check marks back into the model and into each
 * PrintState, computes the page total and starts the preview. PrintDocument then calls
 * document_PrintPage once per page, which walks the tree in fixed order, prints the first
 * unfinished item and marks it done. Items that take several pages (the index and the I/O tables)
 * keep their progress in fields between calls, and NoMorePages resets all of it so the next
 * rendering starts over.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using System.Windows.Forms;

using RalroVio.Controls;

using SelriVo.IO;

using PLCSketch.UI;
using SelriVo.Runtime;

using System.Drawing.Text;

namespace PLCSketch.UI {
	/// <summary>
	/// Summary description for UIPrintSelection.
	/// </summary>
	public class UIPrintSelection : System.Windows.Forms.Form {
		/// <summary>
		/// Tree whose node positions are relied on by index. Root 0 is the project cover, root 1
		/// the index, and roots from 2 on are PLCs. Under a PLC, child 0 is its cover, child 1 its
		/// I/O and children from 2 on are programs; a program's children are its diagrams.
		/// </summary>
		private System.Windows.Forms.TreeView trw;
		private System.Windows.Forms.ImageList iml;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOk;
		protected RalroVio.Controls.exButton btnCancel;
		protected RalroVio.Controls.exButton btnSelectAll;
		protected RalroVio.Controls.exButton btnDeselectAll;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Values are used as indexes into iml, so their order must match the order of the images
		/// in that list.
		/// </summary>
		private enum Images {
			PLC,
			Program,
			Diagram,
			IO,
			COVER,
			INDEX,
			LAYOUT,
		};

		private enum PrintStatuses {
			COVER,
			IO,
			PROGRAMS,
		};

		/// <summary>
		/// Every program of every PLC, filled in the constructor, saved on OK and cleared when the
		/// dialog closes.
		/// </summary>
		private ArrayList	m_programs;
		private Project		m_project;
		private PrintDocument	m_document;
		/// <summary>
		/// Printable area of the current page, refreshed from PrinterBounds at the start of each
		/// PrintPage call and used by all drawing methods.
		/// </summary>
		private Rectangle	m_sheet;
		/// <summary>
		/// One-based number of the page being printed. Each printing method increments it after
		/// drawing, and it is compared with m_pages + 1 to end the document.
		/// </summary>
		private int			m_page;
		/// <summary>
		/// Page number written beside the next index entry, advanced by each entry's page count as
		/// the index is walked.
		/// </summary>
		private int			m_indexpage;
		/// <summary>
		/// Total page count shown in the footer as m_page/m_pages. IndexItems sums it, and
		/// PrintIndex corrects it once the index's own length is known.
		/// </summary>
		private int			m_pages;
		private int			m_currentindex;
		/// <summary>
		/// Header text for the current page; the page printers set it before PrintTop draws it.
		/// </summary>
		private string		m_rheader;
		private System.Windows.Forms.PictureBox picLogo;
		/// <summary>
		/// True until the first index page of a run is drawn, so the index title and the page
		/// recount happen only once per run.
		/// </summary>
		private bool		m_firstindexpage;
		/// <summary>
		/// Which of the five I/O pages comes next for the PLC being printed.
		/// </summary>
		private int			m_iopage;
		/// <summary>
		/// Height of one index line in page units, also used as the index header offset and the
		/// logo's top gap.
		/// </summary>
		private const int	INDEX_DISTANCE = 20;

		/// <summary>
		/// Builds the tree from the project and seeds each check box from the model's Print flags.
		/// Each PLC label shows its code in two lowercase hex digits, e.g. code 10 gives "(0aH)
		/// name".
		/// </summary>
		public UIPrintSelection(Project project)	{
			InitializeComponent();
			m_project=project;
			m_programs=new ArrayList();

			TreeNode node;
			node=new TreeNode(App.Resources.GetString("STRING_PRINT_COVERPRJ"), (int)Images.COVER, (int)Images.COVER);
			node.Checked=m_project.PrintCover;
			// Nodes that produce pages are created with a non-zero last argument: 1 here and for
			// covers and diagrams, and 5 for the I/O node. PLC and program nodes use 0.
			node.Tag=new PrintState(false, "COVERPRJ", 1);
			trw.Nodes.Add(node);

			node=new TreeNode(App.Resources.GetString("STRING_PRINT_INDEXPRJ"), (int)Images.INDEX, (int)Images.INDEX);
			node.Checked=m_project.PrintIndex;
			node.Tag=new PrintState(false, "INDEX", 1);
			trw.Nodes.Add(node);

			TreeNode pnode, pnode1;
			foreach(PLC plc in m_project.PLCs) {
				ArrayList programs;
				// FillPrograms returns the PLC's programs through the out list; they are kept both
				// for the tree and for saving on OK.
				plc.FillPrograms(out programs);
				m_programs.AddRange(programs);

				pnode=new TreeNode(String.Format("({0:x2}H) {1}", plc.Code, plc.Name), (int)Images.PLC, (int)Images.PLC);
				pnode.Checked=plc.Print;
				pnode.Tag=new PrintState(false, plc, 0);			
				trw.Nodes.Add(pnode);

				node=new TreeNode(App.Resources.GetString("STRING_PRINT_COVER"), (int)Images.COVER, (int)Images.COVER);
				node.Checked=plc.PrintCover;
				node.Tag=new PrintState(false, plc, 1);
				pnode.Nodes.Add(node);

				node=new TreeNode(App.Resources.GetString("STRING_PRINT_IO"), (int)Images.IO, (int)Images.IO);
				node.Checked=plc.PrintIO;
				// PrintIO produces five pages (ADCs, DACs, DIs, DOs and events), matching the 5
				// passed here.
				node.Tag=new PrintState(false, plc, 5);
				pnode.Nodes.Add(node);

				foreach(Program program in programs) {
					pnode1=new TreeNode(program.Name, (int)Images.Program, (int)Images.Program);
					pnode1.Checked=program.Print;
					pnode1.Tag=new PrintState(false, program, 0);			
					pnode.Nodes.Add(pnode1);

					// Only FBD programs get diagram children and other programs stay leaves.
					// document_PrintPage relies on this when it casts a program that has diagrams
					// to FBDProgram.
					if (program is FBDProgram) {
						foreach(Diagram diagram in ((FBDProgram)program).Diagrams) {
							node=new TreeNode(diagram.Name, (int)Images.Diagram, (int)Images.Diagram);
							node.Checked=diagram.Print;
							node.Tag=new PrintState(false, diagram, 1);			
							pnode1.Nodes.Add(node);
						}
					}
				}
			}

			trw.ExpandAll();
			// The handler is attached only after all Checked values are set, so seeding the tree
			// from the model does not cascade checks to children or parents.
			trw.AfterCheck+= new TreeViewEventHandler(trw_AfterCheck);;
		}

		/// <summary>
		/// Releases the designer's component container along with the form.
		/// </summary>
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPrintSelection));
			this.trw = new System.Windows.Forms.TreeView();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnDeselectAll = new RalroVio.Controls.exButton();
			this.btnSelectAll = new RalroVio.Controls.exButton();
			this.btnOk = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.picLogo = new System.Windows.Forms.PictureBox();
			this.panBottom.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// trw
			// 
			resources.ApplyResources(this.trw, "trw");
			this.trw.CheckBoxes = true;
			this.trw.ImageList = this.iml;
			this.trw.ItemHeight = 16;
			this.trw.Name = "trw";
			this.trw.ShowRootLines = false;
			// 
			// iml
			// 
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Purple;
			this.iml.Images.SetKeyName(0, "");
			this.iml.Images.SetKeyName(1, "");
			this.iml.Images.SetKeyName(2, "");
			this.iml.Images.SetKeyName(3, "");
			this.iml.Images.SetKeyName(4, "");
			this.iml.Images.SetKeyName(5, "");
			this.iml.Images.SetKeyName(6, "");
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnDeselectAll);
			this.panBottom.Controls.Add(this.btnSelectAll);
			this.panBottom.Controls.Add(this.btnOk);
			this.panBottom.Controls.Add(this.btnCancel);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnDeselectAll
			// 
			resources.ApplyResources(this.btnDeselectAll, "btnDeselectAll");
			this.btnDeselectAll.BackColor = System.Drawing.SystemColors.Control;
			this.btnDeselectAll.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnDeselectAll.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnDeselectAll.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnDeselectAll.Caption = "Disseleziona Tutto";
			this.btnDeselectAll.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDeselectAll.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnDeselectAll.ForeColor = System.Drawing.Color.White;
			this.btnDeselectAll.Image = null;
			this.btnDeselectAll.Name = "btnDeselectAll";
			this.btnDeselectAll.Radius = 9;
			this.btnDeselectAll.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDeselectAll.Click += new System.EventHandler(this.btnDeselectAll_Click);
			// 
			// btnSelectAll
			// 
			resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
			this.btnSelectAll.BackColor = System.Drawing.SystemColors.Control;
			this.btnSelectAll.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnSelectAll.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnSelectAll.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnSelectAll.Caption = "Seleziona Tutto";
			this.btnSelectAll.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnSelectAll.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnSelectAll.ForeColor = System.Drawing.Color.White;
			this.btnSelectAll.Image = null;
			this.btnSelectAll.Name = "btnSelectAll";
			this.btnSelectAll.Radius = 9;
			this.btnSelectAll.TrasparentColor = System.Drawing.Color.Purple;
			this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
			// 
			// btnOk
			// 
			resources.ApplyResources(this.btnOk, "btnOk");
			this.btnOk.BackColor = System.Drawing.SystemColors.Control;
			this.btnOk.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnOk.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnOk.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnOk.Caption = "Stampa";
			this.btnOk.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.ForeColor = System.Drawing.Color.White;
			this.btnOk.Image = ((System.Drawing.Image)(resources.GetObject("btnOk.Image")));
			this.btnOk.Name = "btnOk";
			this.btnOk.Radius = 9;
			this.btnOk.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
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
			this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// picLogo
			// 
			resources.ApplyResources(this.picLogo, "picLogo");
			this.picLogo.Name = "picLogo";
			this.picLogo.TabStop = false;
			// 
			// UIPrintSelection
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.picLogo);
			this.Controls.Add(this.trw);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIPrintSelection";
			this.panBottom.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// Copies the check marks into the model's Print flags and into each node's
		/// PrintState.ToPrint by fixed tree position. It then asks for a printer and opens a
		/// preview of the document.
		/// </summary>
		private void btnOk_Click(object sender, System.EventArgs e)	{
			// Roots 0 and 1 are the project cover and the index; their checks are also stored on
			// the project.
			m_project.PrintCover=trw.Nodes[0].Checked;
			m_project.PrintIndex=trw.Nodes[1].Checked;
			((PrintState)trw.Nodes[0].Tag).ToPrint=trw.Nodes[0].Checked;
			((PrintState)trw.Nodes[1].Tag).ToPrint=trw.Nodes[1].Checked;
			// Roots from 2 on are PLC nodes. Their children 0 and 1 are the cover and I/O nodes,
			// so the program loop below starts at 2.
			for(int n=2;n<trw.Nodes.Count;n++) {
				TreeNode tnode=trw.Nodes[n];
				((PLC)((PrintState)tnode.Tag).Object).Print=tnode.Checked;
				((PLC)((PrintState)tnode.Tag).Object).PrintCover=tnode.Nodes[0].Checked;
				((PLC)((PrintState)tnode.Tag).Object).PrintIO=tnode.Nodes[1].Checked;
				((PrintState)tnode.Tag).ToPrint=tnode.Checked;
				((PrintState)tnode.Nodes[0].Tag).ToPrint=tnode.Nodes[0].Checked;
				((PrintState)tnode.Nodes[1].Tag).ToPrint=tnode.Nodes[1].Checked;
				for(int i=2;i<tnode.Nodes.Count;i++) {
					((Program)((PrintState)tnode.Nodes[i].Tag).Object).Print=tnode.Nodes[i].Checked;
					((PrintState)tnode.Nodes[i].Tag).ToPrint=tnode.Nodes[i].Checked;
					foreach(TreeNode dnode in tnode.Nodes[i].Nodes) {
						((Diagram)((PrintState)dnode.Tag).Object).Print=dnode.Checked;
						((PrintState)dnode.Tag).ToPrint=dnode.Checked;
					}
				}
			}

			// Every gathered program is saved, whether or not it was checked.
			foreach(Program program in m_programs) {
				program.Save();
			}

			m_document = new PrintDocument();
			// Printer settings are kept on the project, so the choice made in the dialog is
			// offered again next time. The first time, they default to all pages.
			if (m_project.PrinterSettings==null) {
				m_project.PrinterSettings = new PrinterSettings();
				m_project.PrinterSettings.PrintRange=PrintRange.AllPages;
			}

			PrintDialog pdlg = new PrintDialog();
			pdlg.AllowPrintToFile=true;
			// Only whole-document printing is offered; page ranges and selection are disabled.
			pdlg.AllowSomePages=false;
			pdlg.AllowSelection=false;
			pdlg.PrinterSettings = m_project.PrinterSettings;
			if (pdlg.ShowDialog(this)==DialogResult.OK) {
				// The page handler is attached only when the user accepts the printer dialog; on
				// cancel no preview is shown.
				m_document.PrintPage +=new System.Drawing.Printing.PrintPageEventHandler(this.document_PrintPage);
				//Create and show the print preview dialog.
				PrintPreviewDialog prtdlg = new PrintPreviewDialog();    
				prtdlg.ClientSize=new System.Drawing.Size(400, 300);
				prtdlg.Location=new System.Drawing.Point(29, 29);
				prtdlg.UseAntiAlias=true ;

				m_document.PrinterSettings=m_project.PrinterSettings;
				// This area fix issues with program generating alone pages or missing of index page.
				m_document.DefaultPageSettings.Margins=new Margins(35,35,55,55);
				prtdlg.Document=m_document;
				// Passing null only resets all progress flags and counters before the preview
				// renders. The next lines sum the page counts of the checked nodes into m_pages,
				// which the footer and the end-of-document test use.
				NoMorePages(null);
				m_pages=0;
				IndexItems(ref m_pages);
				// While it renders, the preview calls document_PrintPage once for each page.
				prtdlg.ShowDialog(this);
			}
			
			// Reached whether or not the printer dialog was accepted; the form closes with OK
			// either way.
			m_programs.Clear();
			DialogResult=DialogResult.OK;
		}

		/// <summary>
		/// Prints exactly one page per call: it finds the first checked item not yet printed, draws
		/// it and returns. Items that span pages return false until their last page, so the same
		/// item is picked again on the next call. Example: with m_pages 10, m_page is 11 after the
		/// tenth page, so the test m_page == m_pages + 1 ends the document.
		/// </summary>
		private void document_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e) {
			// Set the bounds
			PrinterBounds bounds=new PrinterBounds(e);
			m_sheet=bounds.Bounds;
			// Defaults to more pages; only NoMorePages turns this off.
			e.HasMorePages = true;

			// Cover
			TreeNode tnode=trw.Nodes[0];
			// ToPrint comes from the OK click; Printed is set during this run and cleared by
			// NoMorePages.
			PrintState ps=(PrintState)tnode.Tag;
			if (!ps.Printed && ps.ToPrint) {
				ps.Printed=true;
				PrintProjectCover(e);

				// Prints complete page?
				if (m_page==m_pages+1) NoMorePages(e);
				return;
			}

			// Index
			tnode=trw.Nodes[1];
			ps=(PrintState)tnode.Tag;
			if (!ps.Printed && ps.ToPrint) {
				// PrintIndex returns false while the index continues on another page. Printed then
				// stays false, so the next call resumes the index.
				ps.Printed=PrintIndex(e);

				// Prints complete page?
				if (m_page==m_pages+1) NoMorePages(e);
				return;
			}

			// PLCs
			PLC plc;
			for(int n=2; n<trw.Nodes.Count;n++) {
				tnode=trw.Nodes[n];
				ps=(PrintState)tnode.Tag;
				plc=(PLC)ps.Object;
				// A PLC's children are printed only while the PLC node itself is checked and
				// unfinished.
				if (!ps.Printed && ps.ToPrint) {
					PrintState pscover=(PrintState)tnode.Nodes[0].Tag;
					// Cover
					if (!pscover.Printed && pscover.ToPrint) {
						pscover.Printed=true;
						PrintPLCCover(e, (PLC)pscover.Object);
						
						// Prints complete page?
						if (m_page==m_pages+1) NoMorePages(e);
						return;
					} 

					// IO
					PrintState psio=(PrintState)tnode.Nodes[1].Tag;
					if (!psio.Printed && psio.ToPrint) {
						// Same resume rule as the index: PrintIO reports done only after its fifth
						// page.
						psio.Printed=PrintIO(e, (PLC)psio.Object);

						// Prints complete page?
						if (m_page==m_pages+1) NoMorePages(e);
						return;
					} 

					// Programs & diagrams
					for(int i=2;i<tnode.Nodes.Count;i++) {
						PrintState psprg=(PrintState)tnode.Nodes[i].Tag;
						if (!psprg.Printed && psprg.ToPrint) {
							// One diagram is printed per page and call.
							foreach(TreeNode dnode in tnode.Nodes[i].Nodes) {
								PrintState psd=(PrintState)dnode.Tag;
								if (!psd.Printed && psd.ToPrint) {
									PrintDiagram(e, (FBDProgram)psprg.Object, (Diagram)psd.Object);
									psd.Printed=true;

									// Prints complete page?
									if (m_page==m_pages+1) NoMorePages(e);
									return;
								}
							}
							// Reached when all of this program's diagrams are done, or when it has
							// none. The loop then moves to the next program within the same call.
							psprg.Printed=true;
						}
					}
					// All children are done, so the loop falls through to the next PLC in this
					// same call rather than returning with an empty page.
					ps.Printed=true;
				}
			}

			// Prints complete page?
			NoMorePages(e);
		}

		/// <summary>
		/// When given page arguments it ends the document. In every case it resets the paging
		/// counters and the PrintState flags on all three tree levels. A later rendering of the
		/// same document, such as printing from the preview, therefore starts again from the first
		/// page.
		/// </summary>
		private void NoMorePages(PrintPageEventArgs e) {
			if (e!=null) e.HasMorePages = false;

			// Reset all
			m_firstindexpage=true;
			m_iopage=0;
			m_currentindex=0;
			// Both page counters restart at 1, matching the first page's number in the footer and
			// in the index.
			m_indexpage=1;
			m_page=1;
			foreach(TreeNode tnode in trw.Nodes) {
				((PrintState)tnode.Tag).IndexPrinted=false;
				((PrintState)tnode.Tag).IndexPrintedMid=false;
				((PrintState)tnode.Tag).Printed=false;
				foreach(TreeNode tnode1 in tnode.Nodes) {
					((PrintState)tnode1.Tag).IndexPrinted=false;
					((PrintState)tnode1.Tag).IndexPrintedMid=false;
					((PrintState)tnode1.Tag).Printed=false;
					foreach(TreeNode tnode2 in tnode1.Nodes) {
						((PrintState)tnode2.Tag).IndexPrinted=false;
						((PrintState)tnode2.Tag).IndexPrintedMid=false;
						((PrintState)tnode2.Tag).Printed=false;
					}
				}
			}
		}

		/// <summary>
		/// Each Checked change also fires trw_AfterCheck, which cascades as well; the end result is
		/// every node checked.
		/// </summary>
		private void btnSelectAll_Click(object sender, System.EventArgs e) {
			foreach(TreeNode tnode in trw.Nodes) {
				tnode.Checked=true;
				foreach(TreeNode tnode1 in tnode.Nodes) {
					tnode1.Checked=true;
					foreach(TreeNode tnode2 in tnode1.Nodes) {
						tnode2.Checked=true;
					}
				}
			}
		}

		/// <summary>
		/// Clears every node on all three levels; the cascading handler runs for each change.
		/// </summary>
		private void btnDeselectAll_Click(object sender, System.EventArgs e) {
			foreach(TreeNode tnode in trw.Nodes) {
				tnode.Checked=false;
				foreach(TreeNode tnode1 in tnode.Nodes) {
					tnode1.Checked=false;
					foreach(TreeNode tnode2 in tnode1.Nodes) {
						tnode2.Checked=false;
					}
				}
			}
		}

		
		/// <summary>
		/// The handler detaches itself while it changes other nodes. Otherwise each programmatic
		/// Checked change would raise AfterCheck again and recurse.
		/// </summary>
		private void trw_AfterCheck(object sender, TreeViewEventArgs e) {
			trw.AfterCheck-=new TreeViewEventHandler(trw_AfterCheck);
			CheckAll(e.Node, e.Node.Checked);
			CheckAllParents(e.Node, e.Node.Checked);
			trw.AfterCheck+=new TreeViewEventHandler(trw_AfterCheck);
		}

		/// <summary>
		/// Sets every descendant to the same state, depth first.
		/// </summary>
		private void CheckAll (TreeNode parentNode, bool status) 
		{                     
			// traverse down and check/uncheck all treeview nodes 
			foreach (TreeNode childNode in parentNode.Nodes) 
			{                         
				CheckAll(childNode, status);       
				childNode.Checked = status;         
			}                                                                                            
		}     
                                                                                                                                                                   
		/// <summary>
		/// Checks each ancestor up to the root when a node is checked. Unchecking a node leaves its
		/// ancestors as they are, so a PLC can stay checked while all its children are cleared.
		/// </summary>
		private void CheckAllParents (TreeNode parentNode, bool status) 

		{                     
			// traverse up and check/uncheck all parents nodes as required 
			if (parentNode.Parent != null & status)                                          
			{         
					parentNode.Parent.Checked = status;                                               
					CheckAllParents(parentNode.Parent, status);    
			} 
		}    

		/// <summary>
		/// Setting DialogResult closes the modal form.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)	{
			m_programs.Clear();
			DialogResult=DialogResult.Cancel;
		}

		/// <summary>
		/// Draws the project title page at fixed positions. With the 55 top margin set on OK,
		/// MarginBounds.Top is 55. The title band then spans 275–290, the company band 450–465, and
		/// the project name is centered vertically in the 160-high gap between them.
		/// </summary>
		private void PrintProjectCover(PrintPageEventArgs e) {
			// The printed date shown further down is stamped on the project at the moment the
			// cover is drawn.
			m_project.PrintedDate=DateTime.Now;

			string phrase=App.Resources.GetString("STRING_PRINT_PROJECT");
			Graphics grx= e.Graphics;
			
			// Fonts
			Font fBig=new Font("Arial", 36, FontStyle.Bold);
			Font fTitle=new Font("Arial", 14, FontStyle.Bold | FontStyle.Italic);
			Font fn=new Font("Arial", 12, FontStyle.Regular);
			Font fb=new Font("Arial", 12, FontStyle.Bold);
			SizeF sizef=grx.MeasureString(phrase, fTitle);

			// Brush
			SolidBrush sbrBlk=new SolidBrush(Color.Black);

			// Create formatters
			StringFormat sfCL =new StringFormat();
			sfCL.LineAlignment=StringAlignment.Center;
			sfCL.Alignment=StringAlignment.Near;           

			// Rectangles
			RectangleF rfPTitle=new RectangleF(e.MarginBounds.Left, e.MarginBounds.Top+220, e.MarginBounds.Width, 15);
			RectangleF rfPCompany=new RectangleF(rfPTitle.Left, rfPTitle.Bottom+160, rfPTitle.Width, rfPTitle.Height);
			RectangleF rfPName=new RectangleF(rfPTitle.Left, rfPTitle.Bottom, rfPTitle.Width, rfPCompany.Top-rfPTitle.Bottom);
			// rfPTile sits just above the title band, with the measured height of the phrase and a
			// 2-unit gap.
			RectangleF rfPTile=new RectangleF(rfPTitle.Left, rfPTitle.Top-sizef.Height-2, rfPTitle.Width, sizef.Height);

			// Logo
			float scale=0.9F;
			// The logo is scaled to 90% and placed 20 units in from the sheet's right edge,
			// INDEX_DISTANCE below its top.
			RectangleF rfLogo=new RectangleF(m_sheet.Right-picLogo.Image.Width*scale-20, m_sheet.Top + INDEX_DISTANCE, picLogo.Image.Width*scale, picLogo.Image.Height*scale);
			
			// Images
			grx.DrawImage(picLogo.Image, rfLogo);

			// Titles barriers
			LinearGradientBrush lgb=new LinearGradientBrush(rfPTitle, Color.CornflowerBlue, Color.White, 0F, false);
			grx.FillRectangle(lgb, rfPTitle);
			lgb.Dispose();

			grx.DrawString(m_project.Name, fBig, sbrBlk, rfPName, sfCL);
			grx.DrawString(phrase, fTitle, sbrBlk, rfPTile, sfCL);

			lgb=new LinearGradientBrush(rfPCompany, Color.CornflowerBlue, Color.White, 0F, false);
			grx.FillRectangle(lgb, rfPCompany);
			lgb.Dispose();

			// Creation info
			const int n=830;
			const int dg=18;
			RectangleF rct=new RectangleF(e.MarginBounds.Left, n-5, e.MarginBounds.Width, 2);
			grx.FillRectangle(Brushes.CornflowerBlue, rct);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_MAKER"), fn, Brushes.Black, rfPTitle.Left, n);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_JOB"), fn, Brushes.Black, rfPTitle.Left, n+3*dg);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_DESIGNER"), fn, Brushes.Black, rfPTitle.Left, n+4*dg);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_CLIENT"), fn, Brushes.Black, rfPTitle.Left, n+6*dg);
			grx.DrawString(m_project.Maker, fb, Brushes.Black, rfPTitle.Left+200, n);
			grx.DrawString(m_project.MakerAddress1, fn, Brushes.Black, rfPTitle.Left+200, n+dg);
			grx.DrawString(m_project.MakerAddress2, fn, Brushes.Black, rfPTitle.Left+200, n+2*dg);
			grx.DrawString(m_project.Job, fb, Brushes.Black, rfPTitle.Left+200, n+3*dg);
			grx.DrawString(m_project.Designer, fn, Brushes.Black, rfPTitle.Left+200, n+4*dg);
			grx.DrawString(m_project.Client, fb, Brushes.Black, rfPTitle.Left+200, n+6*dg);
			grx.DrawString(m_project.ClientAddress1, fn, Brushes.Black, rfPTitle.Left+200, n+7*dg);
			grx.DrawString(m_project.ClientAddress2, fn, Brushes.Black, rfPTitle.Left+200, n+8*dg);
			
			// Version and date
			int z=1000;
			int u=18;
			rct=new RectangleF(e.MarginBounds.Left, z-5, e.MarginBounds.Width, 2);
			grx.FillRectangle(Brushes.CornflowerBlue, rct);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_VERSION"), fn, Brushes.Black, rfPTitle.Left, z);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_PRINTDATE"), fn, Brushes.Black, rfPTitle.Left, z+u);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_CREATIONDATE"), fn, Brushes.Black, rfPTitle.Left, z+2*u);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_COMPILEDATE"), fn, Brushes.Black, rfPTitle.Left, z+3*u);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_DOWNLOADDATE"), fn, Brushes.Black, rfPTitle.Left, z+4*u);
			
			grx.DrawString(m_project.Version(), fn, Brushes.Black, rfPTitle.Left+200, z);
			grx.DrawString(m_project.PrintedDate.ToShortDateString()+" "+m_project.PrintedDate.ToShortTimeString(), fn, Brushes.Black, rfPTitle.Left+200, z+u);
			grx.DrawString(m_project.CreatedDate.ToShortDateString()+" "+m_project.CreatedDate.ToShortTimeString(), fn, Brushes.Black, rfPTitle.Left+200, z+2*u);
			// DateTime.MinValue marks a date that was never set, and it is printed as a dash.
			if (m_project.CompiledDate!=DateTime.MinValue)
				grx.DrawString(m_project.CompiledDate.ToShortDateString()+" "+m_project.CompiledDate.ToShortTimeString(), fn, Brushes.Black, rfPTitle.Left+200, z+3*u);
			else
				grx.DrawString("-", fn, Brushes.Black, rfPTitle.Left+200, z+3*u);
			if (m_project.DownloadDate!=DateTime.MinValue)
				grx.DrawString(m_project.DownloadDate.ToShortDateString()+" "+m_project.DownloadDate.ToShortTimeString(), fn, Brushes.Black, rfPTitle.Left+200, z+4*u);
			else
				grx.DrawString("-", fn, Brushes.Black, rfPTitle.Left+200, z+4*u);
			
			rct=new RectangleF(e.MarginBounds.Left, z+5*u, e.MarginBounds.Width, 2);
			grx.FillRectangle(Brushes.CornflowerBlue, rct);
			
			fTitle.Dispose();
			fBig.Dispose();
			sbrBlk.Dispose();
			fn.Dispose();
			fb.Dispose();
			fTitle.Dispose();
			fBig.Dispose();

			// The project cover is a single page.
			m_page++;
		}

		/// <summary>
		/// Draws one index page and returns true only when all remaining entries fit. Progress
		/// lives in the PrintState flags and in m_indexpage, so after a false return the next
		/// PrintPage call continues where this page stopped.
		/// </summary>
		private bool PrintIndex(PrintPageEventArgs e) {
			StringFormat stringFormat =new StringFormat();
			stringFormat.LineAlignment=StringAlignment.Center;
			stringFormat.Alignment=StringAlignment.Center;

			Graphics grx= e.Graphics;

			// Intestazione
			m_rheader=App.Resources.GetString("STRING_PRINT_INDEXPRJ");
			
			// The title row sits INDEX_DISTANCE below the top margin; entries start 40 below it.
			Rectangle rect=new Rectangle(e.MarginBounds.Left, e.MarginBounds.Top+INDEX_DISTANCE, e.MarginBounds.Width, INDEX_DISTANCE);
			Font fbig=new Font("Arial", 16, FontStyle.Bold);

			// Only the first index page draws the title and recounts pages. m_pages is rebuilt
			// from zero because IndexItems adds every checked node's page count again.
			if (m_firstindexpage) {
				m_firstindexpage=false;
				grx.DrawString(m_rheader, fbig, Brushes.Black, rect, stringFormat);

				m_pages=0;
				// IndexItems returns the index height in page units. Dividing by the usable height
				// gives the index page count. Example: 60 lines × 20 = 1200 on a 1000-high sheet
				// gives 1200 / (1000 − 20 − 40) + 1 = 2 pages. The index pages stored on its node
				// are already in m_pages, so only the difference is added.
				int muoia=IndexItems(ref m_pages)/(m_sheet.Height - rect.Height - 40) + 1;
				m_pages+=muoia - ((PrintState)trw.Nodes[1].Tag).Pages;
				((PrintState)trw.Nodes[1].Tag).Pages=muoia;
			}
			// The footer is drawn after the recount, so the first index page already shows the
			// corrected total.
			PrintBottom(e);

			int top=rect.Bottom + 40;
			int left=m_sheet.Left;
			foreach(TreeNode tn in trw.Nodes) {
				PrintState ps=(PrintState)tn.Tag;
				// Roots finished on an earlier page are skipped. A partly printed root is entered
				// again, and PrintIndexRec then skips its own line through IndexPrintedMid.
				if (ps.ToPrint && !ps.IndexPrinted) {
					FontStyle fontstyle=FontStyle.Bold;
					// Root entries start in bold. PrintIndexRec switches the style to regular
					// through the ref parameter after creating its font, so only the root's own
					// line is bold.
					if (!PrintIndexRec(tn,  ref left, ref top, e, ref fontstyle)) {
						m_page++;
						
						m_currentindex=left;
						return  false;
					} else {
						// Example of the resulting page numbers: cover 1, index 1, PLC 0, PLC
						// cover 1, I/O 5, program 0 and diagram 1 pages give entries reading 1, 2,
						// 3, 3, 4, 9, 9. A node's own count is added only after its children are
						// listed.
						m_indexpage+=ps.Pages;
					}
					// A blank line separates root entries, matching the extra INDEX_DISTANCE that
					// IndexItems counts.
					top+=INDEX_DISTANCE;
				}
			}
			fbig.Dispose();
			m_page++;
			return true;
		}

		/// <summary>
		/// Draws a node's line and then the lines of its checked descendants, indented 30 units per
		/// level. It returns false as soon as the cursor y has passed the sheet bottom, which
		/// leaves the remaining nodes unmarked for the next page.
		/// </summary>
		private bool PrintIndexRec(TreeNode node, ref int x, ref int y, PrintPageEventArgs e, ref FontStyle fs) {
			// This is checked before drawing, so a line that starts just above the bottom is still
			// drawn.
			if (y>m_sheet.Bottom) return false;

			PrintState ps=(PrintState)node.Tag;

			Graphics g= e.Graphics;
			Font font =new Font("Arial", 12, fs);
			Pen pen=new Pen(Color.Black);
			pen.DashStyle=System.Drawing.Drawing2D.DashStyle.Dot;

			SizeF sz=g.MeasureString(node.Text, font);
			fs=FontStyle.Regular;

			// IndexPrintedMid means this node's own line was already drawn on an earlier page
			// while its children overflowed; on resume only the children are drawn.
			if (ps.ToPrint && !ps.IndexPrinted && !ps.IndexPrintedMid) {
				g.DrawString(node.Text, font, Brushes.Black, x, y);
				// Dotted leader from the end of the text to the page-number column, 3 units above
				// the bottom of the text.
				g.DrawLine(pen, sz.Width+x, y+sz.Height - 3, m_sheet.Right - INDEX_DISTANCE, y+sz.Height  - 3);
				g.DrawString(m_indexpage.ToString(), font, Brushes.Black, m_sheet.Right - INDEX_DISTANCE, y);
				y+=INDEX_DISTANCE;
			}
			ps.IndexPrintedMid=true;
			
			foreach (TreeNode tn in node.Nodes) {
				PrintState pss=(PrintState)tn.Tag;

				// Subtrees finished on earlier pages are skipped.
				if (pss.ToPrint   && !pss.IndexPrinted ){
					PrintState ppss=(PrintState)tn.Tag;

						x+=30;
						if (!PrintIndexRec(tn, ref x, ref y, e, ref fs)) return false;
						
						// After a child's subtree is listed, the running page number moves past
						// the child's own pages.
						m_indexpage+=ppss.Pages;
						x-=30;
				}
			}
			font.Dispose();

			// Set only when every child fitted. An overflow returns before this line, so the node
			// is visited again on the next page.
			ps.IndexPrinted=true;
			return true;
		}


		/// <summary>
		/// Returns the index height in page units and adds the checked nodes' page counts to pages.
		/// Each checked root costs one line plus one blank line, and each checked descendant one
		/// line. Example: cover, index and one PLC with cover, I/O and a program of two diagrams
		/// give 40 + 40 + 40 + 5×20 = 220 units and 1+1+0+1+5+0+2 = 10 pages.
		/// </summary>
		private int IndexItems(ref int pages) {
			int cnt=0;
			foreach(TreeNode tnode in trw.Nodes) {
				if (((PrintState)tnode.Tag).ToPrint) {
					cnt+=INDEX_DISTANCE;
					pages+=((PrintState)tnode.Tag).Pages;
					IndexItemsRec(tnode, ref cnt, ref pages);
					cnt+=INDEX_DISTANCE;
				}
			}
			return cnt;
		}

		/// <summary>
		/// Descends only through checked children, so a checked diagram under an unchecked program
		/// is not counted.
		/// </summary>
		private void IndexItemsRec(TreeNode node, ref int cnt, ref int pages) {
			foreach(TreeNode tnode in node.Nodes) {
				if (((PrintState)tnode.Tag).ToPrint) {
					cnt+=INDEX_DISTANCE;
					pages+=((PrintState)tnode.Tag).Pages;
					IndexItemsRec(tnode, ref cnt, ref pages);
				}
			}
		}

		/// <summary>
		/// Draws a PLC title page. The name and remark go on the left, the code, version and
		/// download date 1000 units below the sheet top, and a rotated board picture in a 300-wide
		/// column on the right.
		/// </summary>
		private void PrintPLCCover(PrintPageEventArgs e, PLC plc) {
			SolidBrush brBlk=new SolidBrush(Color.Black);
			StringFormat sf =new StringFormat();
			sf.LineAlignment=StringAlignment.Center;
			sf.Alignment=StringAlignment.Center;

			Font f=new Font("Arial", 14, FontStyle.Regular);
			Font ft=new Font("Arial", 14, FontStyle.Bold | FontStyle.Italic);
			Font fBig=new Font("Arial", 22, FontStyle.Bold);

			Graphics grx= e.Graphics;

			GraphPlc gp=new GraphPlc();

			// The image column starts 350 in from the sheet's right edge, 50 below its top, and is
			// 100 shorter than the sheet.
			Rectangle rectImage=new Rectangle(m_sheet.Right - 350, m_sheet.Top + 50, 300, m_sheet.Height - 100);
			Rectangle ov=new Rectangle(rectImage.Left, rectImage.Top-25, rectImage.Width, 25);

			//Title area			
			Rectangle rTitle=new Rectangle(m_sheet.Left, rectImage.Top, m_sheet.Width-rectImage.Width-50, 140);
			// rTitle2 is the lower half of the 140-high title area, and the remark is aligned to
			// its bottom.
			Rectangle rTitle2=new Rectangle(m_sheet.Left, rTitle.Top+rTitle.Height/2, m_sheet.Width-rectImage.Width-50, 70);
			int y=1000;
			int dh=INDEX_DISTANCE;
			//Strings
			sf.FormatFlags=StringFormatFlags.MeasureTrailingSpaces;
			sf.LineAlignment=StringAlignment.Near;
			sf.Alignment=StringAlignment.Near;
			grx.DrawString(plc.Name, fBig, brBlk, rTitle, sf);
			sf.LineAlignment=StringAlignment.Far;
			grx.DrawString(plc.Remark, ft, Brushes.Gray, rTitle2, sf);

			grx.DrawString("Code:", f, Brushes.Black, m_sheet.Left, m_sheet.Top+y);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_VERSION"), f, Brushes.Black, m_sheet.Left, m_sheet.Top+y+dh);
			grx.DrawString(App.Resources.GetString("STRING_PRINT_DOWNLOADDATE"), f, Brushes.Black, m_sheet.Left, m_sheet.Top+y+dh*2);
			// The code is printed here in uppercase hex, e.g. 10 prints as "0AH".
			grx.DrawString(String.Format("{0:X2}H", plc.Code), f, Brushes.Black, m_sheet.Left+200, m_sheet.Top+y);
			grx.DrawString(m_project.Version(), f, Brushes.Black, m_sheet.Left+200, m_sheet.Top+y+dh);
			if (plc.DownloadDate!=DateTime.MinValue)
				grx.DrawString(plc.DownloadDate.ToShortDateString()+" "+plc.DownloadDate.ToShortTimeString(), f, Brushes.Black, m_sheet.Left+200, m_sheet.Top+y+dh*2);
			else
				grx.DrawString("-", f, Brushes.Black, m_sheet.Left+200, m_sheet.Top+y+dh*2);
			
			// Width takes the column's height and Height its width, because the bitmap is turned a
			// quarter turn before it is drawn.
			gp.Width=rectImage.Height - 100;
			gp.Height=rectImage.Width - 10;
			gp.Plc=plc;
			// The scale falls as the board count grows: up to 10 boards 0.5, 11–20 0.45, 21–30
			// 0.35, more 0.2. Any remote board divides it by 3, e.g. 15 boards with a remote one
			// give 0.15.
			if (plc.Boards.Count <= 10)gp.scale=0.5F;
			else if (plc.Boards.Count > 10 && plc.Boards.Count <= 20)gp.scale=0.45F;
			else if (plc.Boards.Count > 20 && plc.Boards.Count <= 30)gp.scale=0.35F;
			else gp.scale=0.2F;
			if (plc.RemoteBoards() > 0) gp.scale = gp.scale/ 3 ;

			Bitmap btMap=gp.PaintMe();

			btMap.RotateFlip(RotateFlipType.Rotate90FlipNone);

			// Clipping keeps an oversized picture inside the image column.
			e.Graphics.SetClip(rectImage);
			e.Graphics.DrawImage(btMap, rectImage.Left+15, rectImage.Top+5);
			e.Graphics.ResetClip();

			e.Graphics.DrawLine(Pens.CornflowerBlue, rTitle.Left, rTitle.Top, rTitle.Right-15, rTitle.Top);
			e.Graphics.DrawLine(Pens.CornflowerBlue, rTitle.Left, rTitle.Bottom, rTitle.Right-15, rTitle.Bottom);			

			// Vertical gradient bar, 12 wide, along the column's left edge, starting 25 above it.
			Rectangle rct=new Rectangle(rectImage.Left,ov.Top, 12, rectImage.Height + ov.Height);
			LinearGradientBrush lgb=new LinearGradientBrush(rct, Color.CornflowerBlue, Color.White, 90F, false);

			e.Graphics.FillRectangle(lgb, rct);
			btMap.Dispose();

			ft.Dispose();
			f.Dispose();
			fBig.Dispose();
			brBlk.Dispose();
			lgb.Dispose();

			m_page++;
		}


		/// <summary>
		/// Draws one of a PLC's five I/O pages per call, chosen by m_iopage, and returns true only
		/// after the last (events) page. Each table has a shaded header row and rows 1.4 times the
		/// height of the 8-point font. Tables are padded with empty rows to 48, or to 64 slots for
		/// events; longer lists get no padding.
		/// </summary>
		private bool PrintIO(PrintPageEventArgs e, PLC plc) {
			// PrintBottom runs before m_page is incremented, so the footer shows this page's
			// number.
			PrintBottom(e);

			Graphics grx= e.Graphics;
			Font fBig=new Font("Arial", 14, FontStyle.Bold);
			Font fTabM=new Font("Arial", 8, FontStyle.Regular);
			Font fTab=new Font("Arial", 8, FontStyle.Bold);

			StringFormat sf =new StringFormat();
			sf.LineAlignment=StringAlignment.Center;
			sf.Alignment=StringAlignment.Center;
			// Cells hold a single line; text too long for a cell ends in an ellipsis.
			sf.FormatFlags=StringFormatFlags.NoWrap | StringFormatFlags.LineLimit;
			sf.Trimming=StringTrimming.EllipsisCharacter;
			SizeF sz=grx.MeasureString("A", fTabM);
			Rectangle rct;
			Pen penr=new Pen(Color.Gray);
			SolidBrush brb=new SolidBrush(Color.SkyBlue);
			int top=m_sheet.Top+55;
			int ys=0;
			int t=0;

			ys=(int)(sz.Height * 1.4);
			// m_iopage steps 0→1→2→3→4 across successive PrintPage calls. Every page but the
			// last returns false, so document_PrintPage calls again for the same I/O node. The
			// events page and NoMorePages set it back to 0.
			if (m_iopage==0) {
				m_iopage=1;
				m_rheader=App.Resources.GetString("STRING_PRINT_ADCs");
				PrintTop(e);

				rct=new Rectangle(m_sheet.Left, m_sheet.Top, m_sheet.Width, 50);
				grx.DrawString(m_rheader, fBig, Brushes.Black, rct, sf);

				// ADC columns are 40, 285, 320 and 115 wide, 760 in all, and each cell starts at
				// the previous cell's right edge.
				rct=new Rectangle(m_sheet.Left, top, 40, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawRectangle(penr, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_ADC"), fTab, Brushes.Black, rct, sf);

				rct=new Rectangle(rct.Right, top, 285, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawRectangle(penr, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);

				rct=new Rectangle(rct.Right, top, 320, rct.Height);
				grx.FillRectangle(brb, rct);
				grx.DrawRectangle(penr, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_SENSOR"), fTab, Brushes.Black, rct, sf);

				rct=new Rectangle(rct.Right, top, 115, rct.Height);
				grx.FillRectangle(brb, rct);
				grx.DrawRectangle(penr, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_HARDWARE"), fTab, Brushes.Black, rct, sf);

				top+=ys;
				t=0;
				foreach(ADC adc in plc.Boards.ADCs) {
					t++;
					rct=new Rectangle(m_sheet.Left, top, 40, ys);
					sf.Alignment=StringAlignment.Center;
					grx.DrawString(adc.Name, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 285, rct.Height);
					sf.Alignment=StringAlignment.Near;
					grx.DrawString(adc.Remark, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 320, rct.Height);
					grx.DrawString(adc.SensorName(), fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 115, rct.Height);
					grx.DrawString(adc.Hardware, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}
				for (int n=t; n<48; n++) {
					rct=new Rectangle(m_sheet.Left, top, 40, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 285, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 320, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 115, rct.Height);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}
				fTabM.Dispose();
				fTab.Dispose();
				fBig.Dispose();
				brb.Dispose();

				m_page++;
				return false;
			} else if (m_iopage==1) {
				m_iopage=2;
				m_rheader=App.Resources.GetString("STRING_PRINT_DACs");
				PrintTop(e);

				rct=new Rectangle(m_sheet.Left, m_sheet.Top, m_sheet.Width, 50);
				grx.DrawString(m_rheader, fBig, Brushes.Black, rct, sf);

				rct=new Rectangle(m_sheet.Left, top, 40, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_DAC"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				// DAC columns are 40, 350, 240 and 130 wide.
				rct=new Rectangle(rct.Right, top, 350, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 240, rct.Height);
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_ACTUATOR"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 130, rct.Height);
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_HARDWARE"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				top+=ys;
				t=0;
				foreach(DAC dac in plc.Boards.DACs) {
					t++;
					rct=new Rectangle(m_sheet.Left, top, 40, ys);
					sf.Alignment=StringAlignment.Center;
					grx.DrawString(dac.Name, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 350, rct.Height);
					sf.Alignment=StringAlignment.Near;
					grx.DrawString(dac.Remark, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 240, rct.Height);
					grx.DrawString(dac.ActuatorName(), fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 130, rct.Height);
					grx.DrawString(dac.Hardware, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}

				for (int n=t; n<48; n++) {
					rct=new Rectangle(m_sheet.Left, top, 40, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 350, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 240, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 130, rct.Height);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}
				fTabM.Dispose();
				fTab.Dispose();
				fBig.Dispose();
				brb.Dispose();

				m_page++;
				return false;
			} else if (m_iopage==2) {
				m_iopage=3;
				m_rheader=App.Resources.GetString("STRING_PRINT_DIs");
				PrintTop(e);

				rct=new Rectangle(m_sheet.Left, m_sheet.Top, m_sheet.Width, 50);
				grx.DrawString(m_rheader, fBig, Brushes.Black, rct, sf);

				// DI and DO tables use three columns, 50, 520 and 180 wide.
				rct=new Rectangle(m_sheet.Left, top, 50, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_DI"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 520, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 180, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_HARDWARE"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				top+=ys;
				t=0;
				foreach(DI di in plc.Boards.DIs) {
					t++;
					rct=new Rectangle(m_sheet.Left, top, 50, ys);
					sf.Alignment=StringAlignment.Center;
					grx.DrawString(di.Name, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 520, rct.Height);
					sf.Alignment=StringAlignment.Near;
					grx.DrawString(di.Remark, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 180, rct.Height);
					grx.DrawString(di.Hardware, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}

				for (int n=t; n<48; n++) {
					rct=new Rectangle(m_sheet.Left, top, 50, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 520, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 180, rct.Height);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}
				fTabM.Dispose();
				fTab.Dispose();
				fBig.Dispose();
				brb.Dispose();

				m_page++;
				return false;
			} else if (m_iopage==3) {
				m_iopage=4;
				m_rheader=App.Resources.GetString("STRING_PRINT_DOs");
				PrintTop(e);

				rct=new Rectangle(m_sheet.Left, m_sheet.Top, m_sheet.Width, 50);
				grx.DrawString(m_rheader, fBig, Brushes.Black, rct, sf);

				rct=new Rectangle(m_sheet.Left, top, 50, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_DO"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 520, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 180, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_HARDWARE"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				top+=ys;
				t=0;
				foreach(DO plcDO in plc.Boards.DOs) {
					t++;
					rct=new Rectangle(m_sheet.Left, top, 50, ys);
					sf.Alignment=StringAlignment.Center;
					grx.DrawString(plcDO.Name, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 520, rct.Height);
					sf.Alignment=StringAlignment.Near;
					grx.DrawString(plcDO.Remark, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					rct=new Rectangle(rct.Right, top, 180, rct.Height);
					grx.DrawString(plcDO.Hardware, fTabM, Brushes.Black, rct, sf);
					grx.DrawRectangle(penr, rct);

					top+=ys;
				}

				for (int n=t; n<48; n++) {
					rct=new Rectangle(m_sheet.Left, top, 50, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 520, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 180, rct.Height);
					grx.DrawRectangle(penr, rct);
					top+=ys;
				}
				fTabM.Dispose();
				fTab.Dispose();
				fBig.Dispose();
				brb.Dispose();

				m_page++;
				return false;
			} else {
				// Last I/O page: m_iopage returns to 0, so the next PLC's I/O starts again with
				// the ADC page.
				m_iopage=0;
				m_rheader=App.Resources.GetString("STRING_PRINT_EVENTS");
				PrintTop(e);

				rct=new Rectangle(m_sheet.Left, m_sheet.Top, m_sheet.Width, 50);
				grx.DrawString(m_rheader, fBig, Brushes.Black, rct, sf);

				rct=new Rectangle(m_sheet.Left, top, 50, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_ALARM"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 330, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				
				// Events are laid out in two column pairs side by side, each pair with its own
				// header.
				rct=new Rectangle(rct.Right, top, 50, ys);
				sf.Alignment=StringAlignment.Center;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_ALARM"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);

				rct=new Rectangle(rct.Right, top, 330, rct.Height);
				sf.Alignment=StringAlignment.Near;
				grx.FillRectangle(brb, rct);
				grx.DrawString(App.Resources.GetString("STRING_PRINT_REMARK"), fTab, Brushes.Black, rct, sf);
				grx.DrawRectangle(penr, rct);


				top+=ys;
				t=0;
				int ytop=top;
				int left=m_sheet.Left;

				int st=0;
				// Only AlarmVariable entries are listed, numbered in order as EV1, EV2 and so on
				// after their remark. After the 32nd entry, top goes back to the first data row
				// and left moves past the first pair, so entries 33–64 fill the right pair.
				foreach(Variable variable in plc.Variables) {
					if (variable is AlarmVariable) {
						t++;
						rct=new Rectangle(left, top, 50, ys);
						sf.Alignment=StringAlignment.Center;
						grx.DrawString(variable.Name, fTabM, Brushes.Black, rct, sf);
						grx.DrawRectangle(penr, rct);

						rct=new Rectangle(rct.Right, top, 330, rct.Height);
						sf.Alignment=StringAlignment.Near;
						grx.DrawString(variable.Remark+"(EV"+t.ToString()+")", fTabM, Brushes.Black, rct, sf);
						grx.DrawRectangle(penr, rct);

						top+=ys;
						if (t==32) {
							top=ytop;
							left=rct.Right;
						}
					}
				}

				st=t;
				// Empty slots bring the count up to 64, and the row position returns to the first
				// data row once 32 slots are reached.
				for (int n=t; n<64; n++) {
					st++;
					rct=new Rectangle(m_sheet.Left, top, 50, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 330, rct.Height);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 50, ys);
					grx.DrawRectangle(penr, rct);
					rct=new Rectangle(rct.Right, top, 330, rct.Height);
					grx.DrawRectangle(penr, rct);

					top+=ys;
					if (st==32) {
						top=ytop;
						left=rct.Right;
					}
				}
				fTabM.Dispose();
				fTab.Dispose();
				fBig.Dispose();
				brb.Dispose();

				m_page++;
				return true;
			}
		}

		/// <summary>
		/// Renders one diagram per page. The FBD control draws the diagram at zoom 1 to a bitmap
		/// sized to the program sheet plus 10. The bitmap is turned three quarter turns and
		/// stretched into m_sheet.
		/// </summary>
		private void PrintDiagram(PrintPageEventArgs e, FBDProgram program, Diagram diagram) {
			Graphics grx= e.Graphics;

			// The header joins the program and diagram names with a dash; it must be set before
			// PrintTop reads it.
			m_rheader=program.Name+"-"+diagram.Name; 

			PrintBottom(e);
			PrintTop(e);
			
			FBD fbd=new FBD();
			
			fbd.SheetSize=(SizeF)program.GetSize();
			fbd.Zoom=1;
			fbd.Diagram=diagram;

			fbd.Width=(int)(fbd.SheetPixelSize.Width + 10);
			fbd.Height=(int)(fbd.SheetPixelSize.Height + 10);
			Bitmap map=fbd.PaintMe();
			map.RotateFlip(RotateFlipType.Rotate270FlipNone);

			e.Graphics.DrawImage(map, m_sheet);
			map.Dispose();
			fbd.Dispose();

			m_page++;
		}

		/// <summary>
		/// Draws m_rheader in small gray italics, right-aligned, just above the sheet's top edge.
		/// </summary>
		private void PrintTop(PrintPageEventArgs e) {
			Graphics grx= e.Graphics;

			Font font=new Font("Arial", 9, FontStyle.Italic);
			SizeF sz=grx.MeasureString(m_rheader, font);

			grx.DrawString(m_rheader, font, Brushes.DarkGray, m_sheet.Right-sz.Width, m_sheet.Top-sz.Height);
			font.Dispose();
		}

		/// <summary>
		/// Footer below the sheet: page/total on the right (e.g. 4/10) and the project name on the
		/// left.
		/// </summary>
		private void PrintBottom(PrintPageEventArgs e) {
			Graphics grx= e.Graphics;
			string s=m_page.ToString()+"/"+m_pages.ToString();

			Font font=new Font("Arial", 9, FontStyle.Italic);
			SizeF sz=grx.MeasureString(s, font);

			grx.DrawString(s, font, Brushes.DarkGray, m_sheet.Right-sz.Width, m_sheet.Bottom);
			grx.DrawString(m_project.Name, font, Brushes.DarkGray, m_sheet.Left, m_sheet.Bottom);
			font.Dispose();
		}
	}
}
