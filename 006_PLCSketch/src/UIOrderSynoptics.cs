/*
 * Lets the user reorder the current project's WPF synoptics and saves the new order. FillSynoptics
 * builds a tree in which synoptics without an area sit at the top level and the rest are grouped
 * under one SynopticAreaNode per area name. The Up and Down handlers move the selected node only
 * among its own siblings. On OK the tree is walked top to bottom, each synoptic gets a consecutive
 * Order, then the project's list is sorted and every synoptic is saved.
 */
using RalroVio.Controls;
using SelriVo.Designer;
using System;
using System.Windows.Forms;

namespace PLCSketch
{
	public class UIOrderSynoptics : System.Windows.Forms.Form
	{
		/// <summary>
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TreeView trwSynoptics;
		private System.Windows.Forms.ImageList imlSynoptics;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnUp;
        protected RalroVio.Controls.exButton btnOK;
        protected RalroVio.Controls.exButton btnCancel;
        protected RalroVio.Controls.exButton btnDown;

		public UIOrderSynoptics()
		{
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();

			// Keeps the selected node highlighted while focus is on the Up/Down buttons, so the
			// user can see which item will move.
			trwSynoptics.HideSelection = false;
			FillSynoptics();
		}

		/// <summary>
		/// Area-less synoptics are inserted at position i, ahead of all area nodes, while area
		/// nodes are appended at the end. For example, A (no area), B (area X), C (no area) gives
		/// A, C, X[B].
		/// </summary>
		internal void FillSynoptics()
		{
			int i = 0;

			// With no WPF project the tree stays empty.
			if (App.CurrentProject.WPFProject != null)
			{
				App.CurrentProject.WPFProject.Synoptics.Sort();
				foreach (WPFSynoptic synoptic in App.CurrentProject.WPFProject.Synoptics)
				{
					SynopticNode synopticNode = new SynopticNode(synoptic);
					if (synoptic.Area == "")
						trwSynoptics.Nodes.Insert(i++, synopticNode);
					else
					{
						SynopticAreaNode synopticArea = null;
						// Area nodes are matched by their text, so each area name gets a single
						// group node.
						foreach (TreeNode tn in trwSynoptics.Nodes)
						{
							if (tn is SynopticAreaNode && tn.Text == synoptic.Area) 
							{
								synopticArea = tn as SynopticAreaNode;
								break;
							}
						}
						if (synopticArea != null) 
						{
							synopticArea.Nodes.Add(synopticNode);
						}
						else
						{
							synopticArea = new SynopticAreaNode(synoptic.Area);
							trwSynoptics.Nodes.Add(synopticArea);
							synopticArea.Nodes.Add(synopticNode);
						}
					}
				}
			}
		}

		/// <summary>
		/// Moves the selected node one place up within its parent's collection, or within the top
		/// level. The first node stays where it is.
		/// </summary>
		private void btnUp_Click(object sender, System.EventArgs e)
		{
			if (trwSynoptics.SelectedNode != null) 
			{
				TreeNode tn = trwSynoptics.SelectedNode;
				TreeNode parent = tn.Parent;
				if(parent == null) 
				{
					int index = trwSynoptics.Nodes.IndexOf(tn);
					index--;
					if (index >= 0) 
					{
						trwSynoptics.Nodes.Remove(tn);
						trwSynoptics.Nodes.Insert(index, tn);
					}
					// Reselects the moved node so repeated clicks keep moving the same item.
					trwSynoptics.SelectedNode = tn;
				} 
				else 
				{
					int index = parent.Nodes.IndexOf(tn);
					index--;
					if (index >= 0) 
					{
						parent.Nodes.Remove(tn);
						parent.Nodes.Insert(index, tn);
					}
					trwSynoptics.SelectedNode = tn;
				}
			}
		}

		/// <summary>
		/// Mirror of btnUp_Click; the last sibling stays where it is.
		/// </summary>
		private void btnDown_Click(object sender, System.EventArgs e)
		{
			if (trwSynoptics.SelectedNode != null) 
			{
				TreeNode tn = trwSynoptics.SelectedNode;
				TreeNode parent = tn.Parent;
				if(parent == null) 
				{
					int index = trwSynoptics.Nodes.IndexOf(tn);
					index++;
					if (index < trwSynoptics.Nodes.Count) 
					{
						trwSynoptics.Nodes.Remove(tn);
						trwSynoptics.Nodes.Insert(index, tn);
					}
					trwSynoptics.SelectedNode = tn;
				}
				else 
				{
					int index = parent.Nodes.IndexOf(tn);
					index++;
					if (index < parent.Nodes.Count) 
					{
						parent.Nodes.Remove(tn);
						parent.Nodes.Insert(index, tn);
					}
					trwSynoptics.SelectedNode = tn;
				}
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;

			// Numbers follow the visible order: top-level A, area X[B, D], then C gives A=0, B=1,
			// D=2, C=3. Only the children of area nodes are read, one level deep.
			int sourceOrder = 0;
			foreach (TreeNode tn in trwSynoptics.Nodes)
			{
				if (tn is SynopticNode) 
				{
					WPFSynoptic wpfs = (tn as SynopticNode).Tag as WPFSynoptic;
					wpfs.Order = sourceOrder++;
				}
				else 
				{
					foreach(TreeNode synoptic in tn.Nodes) 
					{
						if (synoptic is SynopticNode) 
                        {
							WPFSynoptic wpfs = (synoptic as SynopticNode).Tag as WPFSynoptic;
							wpfs.Order = sourceOrder++;
						}
					}
				}
			}

			// Saving happens after all Order values are set, so each saved synoptic carries its
			// final position.
			App.CurrentProject.WPFProject.Synoptics.Sort();
			foreach (WPFSynoptic wpfs in App.CurrentProject.WPFProject.Synoptics)
			{
				App.CurrentProject.WPFProject.SaveSynoptic(wpfs);
			}

			this.Cursor = Cursors.Arrow;
			this.DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		private void btnOK_Click_1(object sender, EventArgs e)
		{

		}

		#region Disposing
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIOrderSynoptics));
            this.trwSynoptics = new System.Windows.Forms.TreeView();
            this.imlSynoptics = new System.Windows.Forms.ImageList(this.components);
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnDown = new RalroVio.Controls.exButton();
            this.btnUp = new RalroVio.Controls.exButton();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // trwSynoptics
            // 
            this.trwSynoptics.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.trwSynoptics.Dock = System.Windows.Forms.DockStyle.Top;
            this.trwSynoptics.ImageIndex = 0;
            this.trwSynoptics.ImageList = this.imlSynoptics;
            this.trwSynoptics.Indent = 19;
            this.trwSynoptics.ItemHeight = 16;
            this.trwSynoptics.Location = new System.Drawing.Point(0, 0);
            this.trwSynoptics.MinimumSize = new System.Drawing.Size(50, 50);
            this.trwSynoptics.Name = "trwSynoptics";
            this.trwSynoptics.SelectedImageIndex = 0;
            this.trwSynoptics.ShowNodeToolTips = true;
            this.trwSynoptics.Size = new System.Drawing.Size(518, 373);
            this.trwSynoptics.TabIndex = 12;
            // 
            // imlSynoptics
            // 
            this.imlSynoptics.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlSynoptics.ImageStream")));
            this.imlSynoptics.TransparentColor = System.Drawing.Color.Purple;
            this.imlSynoptics.Images.SetKeyName(0, "");
            this.imlSynoptics.Images.SetKeyName(1, "plc4.bmp");
            this.imlSynoptics.Images.SetKeyName(2, "");
            this.imlSynoptics.Images.SetKeyName(3, "");
            this.imlSynoptics.Images.SetKeyName(4, "");
            this.imlSynoptics.Images.SetKeyName(5, "");
            this.imlSynoptics.Images.SetKeyName(6, "");
            this.imlSynoptics.Images.SetKeyName(7, "displays4.bmp");
            this.imlSynoptics.Images.SetKeyName(8, "");
            this.imlSynoptics.Images.SetKeyName(9, "");
            this.imlSynoptics.Images.SetKeyName(10, "opcs1.bmp");
            this.imlSynoptics.Images.SetKeyName(11, "pannello operatore2.bmp");
            this.imlSynoptics.Images.SetKeyName(12, "");
            this.imlSynoptics.Images.SetKeyName(13, "");
            this.imlSynoptics.Images.SetKeyName(14, "download3.bmp");
            this.imlSynoptics.Images.SetKeyName(15, "");
            this.imlSynoptics.Images.SetKeyName(16, "");
            this.imlSynoptics.Images.SetKeyName(17, "");
            this.imlSynoptics.Images.SetKeyName(18, "diagnostic5.bmp");
            this.imlSynoptics.Images.SetKeyName(19, "plc4 master.bmp");
            this.imlSynoptics.Images.SetKeyName(20, "bus2.bmp");
            this.imlSynoptics.Images.SetKeyName(21, "");
            this.imlSynoptics.Images.SetKeyName(22, "program8.bmp");
            this.imlSynoptics.Images.SetKeyName(23, "");
            this.imlSynoptics.Images.SetKeyName(24, "");
            this.imlSynoptics.Images.SetKeyName(25, "DB.bmp");
            this.imlSynoptics.Images.SetKeyName(26, "pannello operatore2.bmp");
            this.imlSynoptics.Images.SetKeyName(27, "");
            this.imlSynoptics.Images.SetKeyName(28, "");
            this.imlSynoptics.Images.SetKeyName(29, "watch.bmp");
            this.imlSynoptics.Images.SetKeyName(30, "");
            this.imlSynoptics.Images.SetKeyName(31, "");
            this.imlSynoptics.Images.SetKeyName(32, "sheets.bmp");
            this.imlSynoptics.Images.SetKeyName(33, "monitor4.bmp");
            this.imlSynoptics.Images.SetKeyName(34, "program13.bmp");
            this.imlSynoptics.Images.SetKeyName(35, "synoptic1.bmp");
            this.imlSynoptics.Images.SetKeyName(36, "usermultiplo.bmp");
            this.imlSynoptics.Images.SetKeyName(37, "synoptics.bmp");
            this.imlSynoptics.Images.SetKeyName(38, "ALARMS.bmp");
            this.imlSynoptics.Images.SetKeyName(39, "user_admin.png");
            this.imlSynoptics.Images.SetKeyName(40, "user_manager.bmp");
            this.imlSynoptics.Images.SetKeyName(41, "user_supervisor.png");
            this.imlSynoptics.Images.SetKeyName(42, "user_maintainer.bmp");
            this.imlSynoptics.Images.SetKeyName(43, "user_supervisor.bmp");
            this.imlSynoptics.Images.SetKeyName(44, "plcfolder.bmp");
            this.imlSynoptics.Images.SetKeyName(45, "OPC Group.bmp");
            this.imlSynoptics.Images.SetKeyName(46, "plc5.bmp");
            this.imlSynoptics.Images.SetKeyName(47, "PanelHMIGicon1616.png");
            this.imlSynoptics.Images.SetKeyName(48, "charts2.bmp");
            this.imlSynoptics.Images.SetKeyName(49, "scripts2.bmp");
            this.imlSynoptics.Images.SetKeyName(50, "chart3.bmp");
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnDown);
            this.panBottom.Controls.Add(this.btnUp);
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            this.panBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Location = new System.Drawing.Point(0, 371);
            this.panBottom.Name = "panBottom";
            this.panBottom.Size = new System.Drawing.Size(518, 44);
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.TabIndex = 17;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnDown
            // 
            this.btnDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDown.BackColor = System.Drawing.SystemColors.Control;
            this.btnDown.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnDown.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnDown.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnDown.Caption = "Giù";
            this.btnDown.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDown.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnDown.ForeColor = System.Drawing.Color.White;
            this.btnDown.Image = null;
            this.btnDown.Location = new System.Drawing.Point(432, 8);
            this.btnDown.Name = "btnDown";
            this.btnDown.Radius = 8;
            this.btnDown.Size = new System.Drawing.Size(76, 30);
            this.btnDown.TabIndex = 3;
            this.btnDown.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // btnUp
            // 
            this.btnUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnUp.BackColor = System.Drawing.SystemColors.Control;
            this.btnUp.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnUp.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnUp.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnUp.Caption = "Su";
            this.btnUp.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnUp.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnUp.ForeColor = System.Drawing.Color.White;
            this.btnUp.Image = null;
            this.btnUp.Location = new System.Drawing.Point(346, 8);
            this.btnUp.Name = "btnUp";
            this.btnUp.Radius = 8;
            this.btnUp.Size = new System.Drawing.Size(76, 30);
            this.btnUp.TabIndex = 2;
            this.btnUp.TrasparentColor = System.Drawing.Color.Purple;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "OK";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = global::PLCSketch.Properties.Resources.check;
            this.btnOK.Location = new System.Drawing.Point(8, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.btnOK.Size = new System.Drawing.Size(76, 30);
            this.btnOK.TabIndex = 0;
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Location = new System.Drawing.Point(104, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.Size = new System.Drawing.Size(76, 30);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // UIOrderSynoptics
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(518, 415);
            this.ControlBox = false;
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.trwSynoptics);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIOrderSynoptics";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Ordinamento dei Sinottici";
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

		}
	}
}
