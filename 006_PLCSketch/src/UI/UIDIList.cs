/*
 * Dialog that lists the DI entries of a PLC's boards and lets the user edit one. The constructor
 * builds one row per DI, with name, board location and remark, and stores the DI in the row's Tag.
 * Selecting a row enables the modify button. Double-clicking a row or pressing modify opens a UIDI
 * editor for that DI, then refreshes the row's remark and copies the changes into the PLC's
 * variables.
 */
namespace PLCSketch.UI
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using RalroVio.Controls;

	public class UIDIList : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ColumnHeader colRemark;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		private RalroVio.Controls.TitleBar panBottom;
		private RalroVio.Controls.exButton btnClose;
		private RalroVio.Controls.exButton btnModify;
		private System.Windows.Forms.ColumnHeader colBoard;
		private System.Windows.Forms.ListView lswDIs;
		private PLC m_plc;
		private HelpProvider help;

		public UIDIList(PLC plc)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			help = new HelpProvider();

			help.HelpNamespace = "help.chm";
			help.SetHelpNavigator(this, HelpNavigator.Topic);
			help.SetHelpKeyword(this,"plc_listIO.htm");
			help.SetShowHelp(this,true);

			m_plc = plc;
			foreach(DI di in plc.Boards.DIs)
			{
				ListViewItem lvi;
				ListViewItem.ListViewSubItem[] lvsi=new ListViewItem.ListViewSubItem[3];

				lvsi[0]=new ListViewItem.ListViewSubItem();
				lvsi[0].Text=di.Name;

				lvsi[1]=new ListViewItem.ListViewSubItem();
				// External boards on a PLC that is not a StandAlonePLC show their slot as two hex
				// digits; for example, slot 10 gives "0A:" plus the board text, and a remote board
				// uses RemoteSlot with "R:", giving "0AR:". Every other board shows "Internal".
				if(di.Board is ExternalBoard && !(m_plc is StandAlonePLC))
				{
					if(! di.Board.Remote)
						lvsi[1].Text=String.Format("{0:X2}",di.Board.Slot)+":"+di.Board.ToString();
					else
						lvsi[1].Text=String.Format("{0:X2}",di.Board.RemoteSlot)+"R:"+di.Board.ToString();
				}
				else
					lvsi[1].Text="Internal";

				lvsi[2]=new ListViewItem.ListViewSubItem();
				lvsi[2].Text=di.Remark;

				lvi=new ListViewItem(lvsi,0);
				// The Tag keeps the DI so btnModify_Click can get it back from the selected row.
				lvi.Tag=di;

				lswDIs.Items.Add(lvi);
			}

			lswDIs.SelectedIndexChanged += new System.EventHandler(this.lswDIs_SelectedIndexChanged);
			// Double-click reuses the modify handler, so both paths behave the same.
			lswDIs.DoubleClick += new System.EventHandler(this.btnModify_Click);

		}

		/// <summary>
		/// Clean up any resources being used.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIDIList));
			this.lswDIs = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.colBoard = new System.Windows.Forms.ColumnHeader();
			this.colRemark = new System.Windows.Forms.ColumnHeader();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.btnModify = new RalroVio.Controls.exButton();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lswDIs
			// 
			this.lswDIs.AccessibleDescription = resources.GetString("lswDIs.AccessibleDescription");
			this.lswDIs.AccessibleName = resources.GetString("lswDIs.AccessibleName");
			this.lswDIs.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("lswDIs.Alignment")));
			this.lswDIs.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lswDIs.Anchor")));
			this.lswDIs.AutoArrange = false;
			this.lswDIs.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lswDIs.BackgroundImage")));
			this.lswDIs.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.lswDIs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					 this.colName,
																					 this.colBoard,
																					 this.colRemark});
			this.lswDIs.Cursor = System.Windows.Forms.Cursors.Arrow;
			this.lswDIs.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lswDIs.Dock")));
			this.lswDIs.Enabled = ((bool)(resources.GetObject("lswDIs.Enabled")));
			this.lswDIs.Font = ((System.Drawing.Font)(resources.GetObject("lswDIs.Font")));
			this.lswDIs.FullRowSelect = true;
			this.lswDIs.GridLines = true;
			this.lswDIs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lswDIs.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lswDIs.ImeMode")));
			this.lswDIs.LabelWrap = ((bool)(resources.GetObject("lswDIs.LabelWrap")));
			this.lswDIs.Location = ((System.Drawing.Point)(resources.GetObject("lswDIs.Location")));
			this.lswDIs.MultiSelect = false;
			this.lswDIs.Name = "lswDIs";
			this.lswDIs.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lswDIs.RightToLeft")));
			this.lswDIs.Size = ((System.Drawing.Size)(resources.GetObject("lswDIs.Size")));
			this.lswDIs.TabIndex = ((int)(resources.GetObject("lswDIs.TabIndex")));
			this.lswDIs.Text = resources.GetString("lswDIs.Text");
			this.lswDIs.View = System.Windows.Forms.View.Details;
			this.lswDIs.Visible = ((bool)(resources.GetObject("lswDIs.Visible")));
			// 
			// colName
			// 
			this.colName.Text = resources.GetString("colName.Text");
			this.colName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colName.TextAlign")));
			this.colName.Width = ((int)(resources.GetObject("colName.Width")));
			// 
			// colBoard
			// 
			this.colBoard.Text = resources.GetString("colBoard.Text");
			this.colBoard.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colBoard.TextAlign")));
			this.colBoard.Width = ((int)(resources.GetObject("colBoard.Width")));
			// 
			// colRemark
			// 
			this.colRemark.Text = resources.GetString("colRemark.Text");
			this.colRemark.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colRemark.TextAlign")));
			this.colRemark.Width = ((int)(resources.GetObject("colRemark.Width")));
			// 
			// panBottom
			// 
			this.panBottom.AccessibleDescription = resources.GetString("panBottom.AccessibleDescription");
			this.panBottom.AccessibleName = resources.GetString("panBottom.AccessibleName");
			this.panBottom.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("panBottom.Anchor")));
			this.panBottom.AutoScroll = ((bool)(resources.GetObject("panBottom.AutoScroll")));
			this.panBottom.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMargin")));
			this.panBottom.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMinSize")));
			this.panBottom.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panBottom.BackgroundImage")));
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnClose);
			this.panBottom.Controls.Add(this.btnModify);
			this.panBottom.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panBottom.Dock")));
			this.panBottom.Enabled = ((bool)(resources.GetObject("panBottom.Enabled")));
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.Font = ((System.Drawing.Font)(resources.GetObject("panBottom.Font")));
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panBottom.ImeMode")));
			this.panBottom.Location = ((System.Drawing.Point)(resources.GetObject("panBottom.Location")));
			this.panBottom.Name = "panBottom";
			this.panBottom.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panBottom.RightToLeft")));
			this.panBottom.Size = ((System.Drawing.Size)(resources.GetObject("panBottom.Size")));
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.TabIndex = ((int)(resources.GetObject("panBottom.TabIndex")));
			this.panBottom.Title = null;
			this.panBottom.Visible = ((bool)(resources.GetObject("panBottom.Visible")));
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnClose
			// 
			this.btnClose.AccessibleDescription = resources.GetString("btnClose.AccessibleDescription");
			this.btnClose.AccessibleName = resources.GetString("btnClose.AccessibleName");
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnClose.Anchor")));
			this.btnClose.AutoScroll = ((bool)(resources.GetObject("btnClose.AutoScroll")));
			this.btnClose.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnClose.AutoScrollMargin")));
			this.btnClose.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnClose.AutoScrollMinSize")));
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnClose.BackgroundImage")));
			this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnClose.Caption = "Ok";
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnClose.Dock")));
			this.btnClose.Enabled = ((bool)(resources.GetObject("btnClose.Enabled")));
			this.btnClose.Font = ((System.Drawing.Font)(resources.GetObject("btnClose.Font")));
			this.btnClose.ForeColor = System.Drawing.Color.White;
			this.btnClose.Image = ((System.Drawing.Image)(resources.GetObject("btnClose.Image")));
			this.btnClose.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnClose.ImeMode")));
			this.btnClose.Location = ((System.Drawing.Point)(resources.GetObject("btnClose.Location")));
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 9;
			this.btnClose.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnClose.RightToLeft")));
			this.btnClose.Size = ((System.Drawing.Size)(resources.GetObject("btnClose.Size")));
			this.btnClose.TabIndex = ((int)(resources.GetObject("btnClose.TabIndex")));
			this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
			this.btnClose.Visible = ((bool)(resources.GetObject("btnClose.Visible")));
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// btnModify
			// 
			this.btnModify.AccessibleDescription = resources.GetString("btnModify.AccessibleDescription");
			this.btnModify.AccessibleName = resources.GetString("btnModify.AccessibleName");
			this.btnModify.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnModify.Anchor")));
			this.btnModify.AutoScroll = ((bool)(resources.GetObject("btnModify.AutoScroll")));
			this.btnModify.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnModify.AutoScrollMargin")));
			this.btnModify.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnModify.AutoScrollMinSize")));
			this.btnModify.BackColor = System.Drawing.SystemColors.Control;
			this.btnModify.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnModify.BackgroundImage")));
			this.btnModify.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnModify.Caption = "Modifica";
			this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnModify.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnModify.Dock")));
			this.btnModify.Enabled = ((bool)(resources.GetObject("btnModify.Enabled")));
			this.btnModify.Font = ((System.Drawing.Font)(resources.GetObject("btnModify.Font")));
			this.btnModify.ForeColor = System.Drawing.Color.White;
			this.btnModify.Image = ((System.Drawing.Image)(resources.GetObject("btnModify.Image")));
			this.btnModify.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnModify.ImeMode")));
			this.btnModify.Location = ((System.Drawing.Point)(resources.GetObject("btnModify.Location")));
			this.btnModify.Name = "btnModify";
			this.btnModify.Radius = 8;
			this.btnModify.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnModify.RightToLeft")));
			this.btnModify.Size = ((System.Drawing.Size)(resources.GetObject("btnModify.Size")));
			this.btnModify.TabIndex = ((int)(resources.GetObject("btnModify.TabIndex")));
			this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
			this.btnModify.Visible = ((bool)(resources.GetObject("btnModify.Visible")));
			this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
			// 
			// UIDIList
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackColor = System.Drawing.SystemColors.Window;
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.ControlBox = false;
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lswDIs);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UIDIList";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void lswDIs_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// MultiSelect is off, so at most one row can be selected.
			btnModify.Enabled=lswDIs.SelectedItems.Count>0;
		}

		private void btnModify_Click(object sender, System.EventArgs e)
		{
			if(lswDIs.SelectedItems.Count>0)
			{
				DI di=(DI)lswDIs.SelectedItems[0].Tag;
				UIDI uiIO=new UIDI(di,m_plc);
				uiIO.ShowDialog(this);
				// Only the remark column (index 2) is refreshed after editing; the name and board
				// columns keep their old text.
				lswDIs.SelectedItems[0].SubItems[2].Text=di.Remark;
				lswDIs.Update();
				this.m_plc.Boards.AdjustName();
				// If no variable has the DI's address, varModified stays null and is still passed
				// to AdjustChanges.
				Variable varModified=null;
				foreach(Variable var in this.m_plc.Variables)
					if(var.Address==di.Address)
					{
						// Only the first variable with a matching address is updated, because of
						// the break.
						var.Type=0;
						var.Remark=di.Remark;
						varModified=var;
						break;
					}
				this.m_plc.AdjustChanges(varModified, true);
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			DialogResult=DialogResult.OK;
		}
	}

}
