/*
 * Shows a dialog where the user picks, per PLC, what to send: one checkable root per PLC with four
 * children in a fixed order (settings, field, programs, setpoints). Expandable DDCCompact PLCs get
 * one extra grandchild under settings and under field for the boards. The constructor fills the
 * checks from the PLC flags, and the AfterCheck handler spreads each change through the tree.
 * btnOk_Click reads the children by position, so the order in which the constructor adds them must
 * stay in step with it. Nothing is written back to the PLCs unless OK is pressed.
 */
using System;
using System.Windows.Forms;
using CalvoRix.Lib;
using RalroVio;
using System.Drawing;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UploadConfigurationForm : Form
	{
		/// <summary>
		/// Root nodes carry their PLC in Tag; child nodes carry no Tag and are found by position.
		/// </summary>
		private TreeView trw;
		private ImageList iml;
		private TitleBar panBottom;
		protected exButton btnOk;
		protected exButton btnCancel;
		protected exButton btnSelectAll;
		protected exButton btnDeselectAll;
		private System.ComponentModel.IContainer components;

		public UploadConfigurationForm(PLCs plcs)
		{
			this.InitializeComponent();

			TreeNode node;
			TreeNode child;
			TreeNode child2;
			foreach(PLC plc in plcs)
			{
				// Later tests override earlier ones, so the slave test wins. For example, an
				// expandable DDCCompact that is a slave ends with the Slave image, not DDCCompact.
				Images imageIndex = Images.PLC;
				if(plc is StandAlonePLC) imageIndex = Images.PLCStandAlone;
				if((plc is DDCCompact) && (plc as DDCCompact).Expandable) imageIndex = Images.DDCCompact;
				if((plc is DDCCompact) && !(plc as DDCCompact).Expandable) imageIndex = Images.PLCStandAlone;
				if((plc is DDCCompact) && (plc as DDCCompact).IsSlave()) imageIndex = Images.Slave;
				
				// Codes print as two-digit lowercase hex. Code 10 with LastWrittenCode 12 gives
				// "(0aH) Name (Ex:0cH)"; when the codes match, the Ex part is dropped.
				if (plc.Code!=plc.LastWrittenCode)
					node = new TreeNode(string.Format("({0:x2}H) {1} (Ex:{2:x2}H)",plc.Code,plc.Name,plc.LastWrittenCode),(int)imageIndex,(int)imageIndex);
				else
					node = new TreeNode(string.Format("({0:x2}H) {1}",plc.Code,plc.Name),(int)imageIndex,(int)imageIndex);
				
				if((plc is DDCCompact) && (plc as DDCCompact).IsSlave())
					node.Text += " - (Slave)";

				node.Checked = plc.Upload;
				node.Tag = plc;
				trw.Nodes.Add(node);

				if(plc is DDCWce)
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCWCESETTINGS"),(int)Images.Configuration,(int)Images.Configuration);
				else if(plc is DDCCompact)
				{
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCWCESETTINGS"),(int)Images.Configuration,(int)Images.Configuration);
					if((plc as DDCCompact).Expandable)
					{
						child2 = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCSETTINGSBOARDS"),(int)Images.None,(int)Images.None);
						child.Nodes.Add(child2);
						// Board grandchildren are drawn gray and start from their own flags, not
						// from the parent check.
						child2.Checked = ((DDCCompact)plc).UploadConfigurationBoards;
						child2.ForeColor = Color.Gray;
					}
				}
				else
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCSETTINGS"),(int)Images.Configuration,(int)Images.Configuration);

				child.Checked = plc.Settings.Upload;
				node.Nodes.Add(child);

				if(plc is DDCWce)
				{
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCWCEFIELD"),(int)Images.Sensors,(int)Images.Sensors);
					node.Nodes.Add(child);
					child.Checked = plc.UploadField;
				}
				else if(plc is DDCCompact)
				{
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_FIELD"),(int)Images.Sensors,(int)Images.Sensors);
					if((plc as DDCCompact).Expandable)
					{
						child2 = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_FIELDSLAVEBOARDS"),(int)Images.None,(int)Images.None);
						child.Nodes.Add(child2);
						child2.Checked = ((DDCCompact)plc).UploadFieldBoards;
						child2.ForeColor = Color.Gray;
					}
					node.Nodes.Add(child);
					child.Checked = plc.UploadField;
				}
				else
				{
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_FIELD"),(int)Images.Sensors,(int)Images.Sensors);
					node.Nodes.Add(child);
					child.Checked = plc.UploadField;
				}

				if(plc is DDCWce)
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCWCEPROGRAMS"),(int)Images.Programs,(int)Images.Programs);
				else if(plc is DDCCompact)
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_DDCCOMPACTPROGRAMS"),(int)Images.Programs,(int)Images.Programs);
				else
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PROGRAMS"),(int)Images.Programs,(int)Images.Programs);
				node.Nodes.Add(child);
				child.Checked = plc.UploadPrograms;

				if(plc is DDCWce)
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_PLCWCESPDEFAULTVALUE"),(int)Images.Variables,(int)Images.Variables);
				else if(plc is DDCCompact)
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_SPDEFAULTVALUE"),(int)Images.Variables,(int)Images.Variables);
				else
					child = new TreeNode(App.Resources.GetString("STRING_PRJEXPLORER_SPDEFAULTVALUE"),(int)Images.Variables,(int)Images.Variables);
				node.Nodes.Add(child);
				child.Checked = plc.UploadSetpoints;

			}
			// The handler is attached only after the tree is built, so the checks set above keep
			// the PLC values instead of cascading into each other.
			trw.ExpandAll();

			trw.AfterCheck +=new TreeViewEventHandler(trw_AfterCheck);
			
		}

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

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UploadConfigurationForm));
			this.trw = new System.Windows.Forms.TreeView();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnDeselectAll = new RalroVio.Controls.exButton();
			this.btnSelectAll = new RalroVio.Controls.exButton();
			this.btnOk = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// trw
			// 
			resources.ApplyResources(this.trw, "trw");
			this.trw.CheckBoxes = true;
			this.trw.ImageList = this.iml;
			this.trw.ItemHeight = 24;
			this.trw.Name = "trw";
			// 
			// iml
			// 
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Purple;
			this.iml.Images.SetKeyName(0, "plc4.bmp");
			this.iml.Images.SetKeyName(1, "");
			this.iml.Images.SetKeyName(2, "");
			this.iml.Images.SetKeyName(3, "");
			this.iml.Images.SetKeyName(4, "plc5.bmp");
			this.iml.Images.SetKeyName(5, "plccompact.bmp");
			this.iml.Images.SetKeyName(6, "plcbwdia.bmp");
			this.iml.Images.SetKeyName(7, "chart3.bmp");
			this.iml.Images.SetKeyName(8, "empty.bmp");
			this.iml.Images.SetKeyName(9, "plcslave.bmp");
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
			this.btnOk.Caption = "Download";
			this.btnOk.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.ForeColor = System.Drawing.Color.White;
			this.btnOk.Image = global::PLCSketch.Properties.Resources.check;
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
			this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// UploadConfigurationForm
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.trw);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UploadConfigurationForm";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Each value is an index into iml's image list; index 3 has no member here.
		/// </summary>
		enum Images
		{
			PLC = 0,
			Configuration = 1,
			Programs = 2,
			PLCStandAlone = 4,
			DDCCompact = 5,
			Variables = 6,
			Sensors = 7,
			None = 8,
			Slave = 9
		}

		private void btnSelectAll_Click(object sender, System.EventArgs e)
		{
			// Setting Checked from code raises AfterCheck, so the handler also carries the change
			// down to the board grandchildren.
			foreach(TreeNode node in trw.Nodes)
			{
				node.Checked = true;
				foreach(TreeNode child in node.Nodes)
					child.Checked = true;
			}
		}

		private void btnDeselectAll_Click(object sender, System.EventArgs e)
		{
			foreach(TreeNode node in trw.Nodes)
			{
				node.Checked = false;
				foreach(TreeNode child in node.Nodes)
					child.Checked = false;
			}
		}

		/// <summary>
		/// Unchecking a node clears all its descendants and leaves its ancestors alone. Checking a
		/// node sets all its descendants and every ancestor up to the root.
		/// </summary>
		private void trw_AfterCheck(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Disable the event - a node's Check state is changing
			trw.AfterCheck -= new TreeViewEventHandler(trw_AfterCheck);
			
			// Update the current node's state and child nodes
			CheckAll(e.Node, e.Node.Checked);
			// Update the visual state of any modified parent nodes
			CheckAllParents(e.Node, e.Node.Checked);
			
			// Enable the event
			trw.AfterCheck += new TreeViewEventHandler(trw_AfterCheck);
		}
		
		/// <summary>
		/// Walks depth-first, setting each grandchild before its child, on every level below
		/// parentNode.
		/// </summary>
		private void CheckAll(TreeNode parentNode, bool status)
		{
			foreach (TreeNode node in parentNode.Nodes)
			{
				CheckAll(node, status);
				node.Checked = status;
			}
		}

		private void CheckAllParents(TreeNode parentNode, bool status)
		{
			// The node's Parent property will be null/nothing if the
			// node is a root node
			if (parentNode.Parent != null & status == true)
			{
				parentNode.Parent.Checked = status;
				CheckAllParents(parentNode.Parent, status);
			}
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			// Assumes every root has the four children at indexes 0 to 3, as the constructor
			// builds them.
			foreach(TreeNode node in trw.Nodes)
			{
				if (node.Tag is PLC)
				{
					((PLC)node.Tag).Upload				= node.Checked;
					((PLC)node.Tag).Settings.Upload		= node.Nodes[0].Checked;
					// A StandAlonePLC never uploads settings, whatever its settings node shows.
					if (node.Tag is StandAlonePLC) 
					{
						((PLC)node.Tag).Settings.Upload	= false;
					}
					((PLC)node.Tag).UploadField			= node.Nodes[1].Checked;
					((PLC)node.Tag).UploadPrograms		= node.Nodes[2].Checked;
					((PLC)node.Tag).UploadSetpoints		= node.Nodes[3].Checked;
					// Only expandable DDCCompact roots have the board grandchildren; any other
					// root has none to read at that index.
					if(node.Tag is DDCCompact && (node.Tag as DDCCompact).Expandable)
					{
						((DDCCompact)node.Tag).UploadConfigurationBoards = node.Nodes[0].Nodes[0].Checked;
						((DDCCompact)node.Tag).UploadFieldBoards         = node.Nodes[1].Nodes[0].Checked;
					}
					
				}
			}			
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Cancel discards the checks, because the PLC flags are only written in btnOk_Click.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;		
		}
	}
}
