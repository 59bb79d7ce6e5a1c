/*
 * Shows every DAC on the PLC's boards in a four-column list: name, board location, actuator and
 * remark. The user can open an editor for one DAC from that list. The constructor fills the list
 * once from plc.Boards.DACs and stores each DAC in its row's Tag. Pressing Modify or
 * double-clicking a row opens UIDAC for the selected DAC. Afterwards the handler refreshes that
 * row, calls AdjustName on the boards and copies the DAC's type and remark onto the variable at
 * the same address.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UIDACList : System.Windows.Forms.Form
    {
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.ColumnHeader colRemark;
        private System.ComponentModel.IContainer components;
        private RalroVio.Controls.TitleBar panBottom;
        private RalroVio.Controls.exButton btnClose;
        private RalroVio.Controls.exButton btnModify;
        private System.Windows.Forms.ColumnHeader colActuator;
        private System.Windows.Forms.ListView lswDACs;
        private System.Windows.Forms.ColumnHeader colBoard;
        /// <summary>
        /// PLC given to the constructor; btnModify_Click uses it later to open the editor, rename
        /// boards and update variables.
        /// </summary>
        private PLC m_plc;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIDACList));
            this.lswDACs = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colActuator = new System.Windows.Forms.ColumnHeader();
            this.colRemark = new System.Windows.Forms.ColumnHeader();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnClose = new RalroVio.Controls.exButton();
            this.btnModify = new RalroVio.Controls.exButton();
            this.colBoard = new System.Windows.Forms.ColumnHeader();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswDACs
            // 
            this.lswDACs.AccessibleDescription = resources.GetString("lswDACs.AccessibleDescription");
            this.lswDACs.AccessibleName = resources.GetString("lswDACs.AccessibleName");
            this.lswDACs.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("lswDACs.Alignment")));
            this.lswDACs.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lswDACs.Anchor")));
            this.lswDACs.AutoArrange = false;
            this.lswDACs.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lswDACs.BackgroundImage")));
            this.lswDACs.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lswDACs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colBoard,
            this.colActuator,
            this.colRemark});
            this.lswDACs.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.lswDACs.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lswDACs.Dock")));
            this.lswDACs.Enabled = ((bool)(resources.GetObject("lswDACs.Enabled")));
            this.lswDACs.Font = ((System.Drawing.Font)(resources.GetObject("lswDACs.Font")));
            this.lswDACs.FullRowSelect = true;
            this.lswDACs.GridLines = true;
            this.lswDACs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lswDACs.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lswDACs.ImeMode")));
            this.lswDACs.LabelWrap = ((bool)(resources.GetObject("lswDACs.LabelWrap")));
            this.lswDACs.Location = ((System.Drawing.Point)(resources.GetObject("lswDACs.Location")));
            this.lswDACs.MultiSelect = false;
            this.lswDACs.Name = "lswDACs";
            this.lswDACs.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lswDACs.RightToLeft")));
            this.lswDACs.Size = ((System.Drawing.Size)(resources.GetObject("lswDACs.Size")));
            this.lswDACs.TabIndex = ((int)(resources.GetObject("lswDACs.TabIndex")));
            this.lswDACs.Text = resources.GetString("lswDACs.Text");
            this.lswDACs.View = System.Windows.Forms.View.Details;
            this.lswDACs.Visible = ((bool)(resources.GetObject("lswDACs.Visible")));
            // 
            // colName
            // 
            this.colName.Text = resources.GetString("colName.Text");
            this.colName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colName.TextAlign")));
            this.colName.Width = ((int)(resources.GetObject("colName.Width")));
            // 
            // colActuator
            // 
            this.colActuator.Text = resources.GetString("colActuator.Text");
            this.colActuator.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colActuator.TextAlign")));
            this.colActuator.Width = ((int)(resources.GetObject("colActuator.Width")));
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
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
            this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
            // colBoard
            // 
            this.colBoard.Text = resources.GetString("colBoard.Text");
            this.colBoard.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colBoard.TextAlign")));
            this.colBoard.Width = ((int)(resources.GetObject("colBoard.Width")));
            // 
            // UIDACList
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
            this.Controls.Add(this.lswDACs);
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
            this.Name = "UIDACList";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = resources.GetString("$this.Text");
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        private System.Windows.Forms.HelpProvider help;

        public UIDACList(PLC plc)
        {
            InitializeComponent();

            help = new System.Windows.Forms.HelpProvider();
            help.HelpNamespace = "help.chm";
            help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            help.SetHelpKeyword(this, "plc_listIO.htm");
            help.SetShowHelp(this, true);

            m_plc = plc;

            foreach (DAC dac in plc.Boards.DACs)
            {
                System.Windows.Forms.ListViewItem.ListViewSubItem[] subs = new System.Windows.Forms.ListViewItem.ListViewSubItem[4];
                subs[0] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subs[0].Text = dac.Name;
                subs[1] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                // An external board on a PLC that is not a StandAlonePLC shows its slot as two hex
                // digits, then its ToString(). For example, local slot 10 gives "0A:" and remote
                // slot 10 gives "0AR:". Every other case shows "Internal".
                if (dac.Board is ExternalBoard && !(m_plc is StandAlonePLC))
                {
                    if (!dac.Board.Remote)
                    {
                        subs[1].Text = string.Format("{0:X2}", dac.Board.Slot) + ":" + dac.Board.ToString();
                    }
                    else
                    {
                        subs[1].Text = string.Format("{0:X2}", dac.Board.RemoteSlot) + "R:" + dac.Board.ToString();
                    }
                }
                else
                {
                    subs[1].Text = "Internal";
                }
                subs[2] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subs[2].Text = dac.ActuatorName();
                subs[3] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subs[3].Text = dac.Remark;
                // The Tag holds the DAC, so the modify handler can get the DAC back from the
                // selected row.
                System.Windows.Forms.ListViewItem item = new System.Windows.Forms.ListViewItem(subs, 0);
                item.Tag = dac;
                this.lswDACs.Items.Add(item);
            }
            lswDACs.SelectedIndexChanged += new EventHandler(lswDACs_SelectedIndexChanged);
            // A double-click on a row runs the same handler as the Modify button.
            lswDACs.DoubleClick += new EventHandler(btnModify_Click);
        }

        private void lswDACs_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Modify is enabled only while a row is selected. MultiSelect is off, so at most one
            // row can be selected.
            btnModify.Enabled = (lswDACs.SelectedItems.Count > 0);
        }

        private void btnModify_Click(object sender, EventArgs e)
        {
            if (lswDACs.SelectedItems.Count > 0)
            {
                DAC d = (DAC)lswDACs.SelectedItems[0].Tag;

                UIDAC dlg = new UIDAC(d, m_plc);
                dlg.ShowDialog(this);
                // Only the actuator and remark columns (sub-items 2 and 3) are rewritten from the
                // edited DAC.
                lswDACs.SelectedItems[0].SubItems[2].Text = d.ActuatorName();
                lswDACs.SelectedItems[0].SubItems[3].Text = d.Remark;
                lswDACs.Update();

                m_plc.Boards.AdjustName();

                Variable modified = null;
                // attualizziamo le eventuali variabili legate a questa uscita
                foreach (Variable var in m_plc.Variables)
                {
                    // Only the first variable whose address matches is updated, because the loop
                    // breaks on it. If no variable matches, modified stays null and AdjustChanges
                    // is still called with null.
                    if (var.Address == d.Address)
                    {
                        if (d.Digital)
                        {
                            var.Type = Pin.Types.Digital;
                        }
                        else
                        {
                            var.Type = Pin.Types.Analog;
                        }
                        var.Remark = d.Remark;
                        modified = var;
                        break;
                    }
                }
                m_plc.AdjustChanges(modified, true);
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            // Setting DialogResult ends the modal display of this form.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
        }//btnClose_Click
    }
}
