/*
 * A dialog for editing a clock node on an operator-panel display. The constructor lists the PLCs
 * to choose from and places the date and time areas from the node's stored positions. The user
 * moves an area by dragging the sample date or time text onto the display. The mouse handlers set
 * m_selectArea, which tells the three drag handlers which area to move. OK copies the chosen PLC
 * code and both start positions back into the ClockNode.
 */
namespace PLCSketch.UI
{
    using RalroVio.Controls;
    using PLCSketch;
    using PLCSketch.UI;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class UIPanelNodeEditClock : UIPanelNodeEditBase
    {
        /// <summary>
        /// Index into display.Areas for the area being dragged: 0 is the date and 1 is the time.
        /// </summary>
        private int m_selectArea;
        private IContainer components;
        private Label lblPLC;
        private SelectBox cmbPLC;
        protected exButton btnReset;
        internal ExTextBox txtDate;
        internal ExTextBox txtTime;
        private Label label3;

        public UIPanelNodeEditClock()
        {
            RalroVio.Controls.Display.MAXCOLUMNS = 0x18;
            this.InitializeComponent();
        }

        /// <summary>
        /// Init runs after m_node is set. Areas 0 and 1 are then sized from the sample texts before
        /// any stored position is applied.
        /// </summary>
        public UIPanelNodeEditClock(BaseNode node, Project project)
        {
            this.InitializeComponent();
            this.m_node = node;
            this.Init();
            this.cmbPLC.AddItem((byte) 0, App.Resources.GetString("STRING_DISPLAY"));
            foreach (PLC plc in project.PLCs)
            {
                // Each PLC is listed under its code as two hex digits plus "H", so code 10 shows
                // as "0AH". Item 0 is the resource-named display entry added above.
                this.cmbPLC.AddItem(plc.Code, $"{plc.Code:X2}H");
            }
            this.cmbPLC.SelectedItem = (byte)((ClockNode) this.m_node).ClockVariable.Code;
            this.m_selectArea = 0;
            this.display.DragEnter += new DragEventHandler(this.display_DragEnter);
            this.display.DragOver += new DragEventHandler(this.display_DragOver);
            this.display.DragDrop += new DragEventHandler(this.display_DragDrop);
            this.display.Areas[0].TestString = this.txtDate.Text;
            this.display.Areas[1].TestString = this.txtTime.Text;
            // A stored position of -1 means the date was never placed, so this code leaves area
            // 0's Enable flag untouched.
            if (((ClockNode) node).PositionDate != -1)
            {
                this.display.Areas[0].StartChar = ((ClockNode) node).PositionDate;
                this.display.Areas[0].Enable = true;
            }
            if (((ClockNode) node).PositionTime != -1)
            {
                this.display.Areas[1].StartChar = ((ClockNode) node).PositionTime;
                this.display.Areas[1].Enable = true;
            }
            // ControlAreas runs once, after both areas have their start positions.
            this.display.ControlAreas();
            this.txtDate.MouseMove += new MouseEventHandler(this.txtDate_MouseMove);
            this.txtTime.MouseMove += new MouseEventHandler(this.txtTime_MouseMove);
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
        }

        /// <summary>
        /// Save runs first, then the node's string, PLC code and both start columns are written
        /// back. The start columns are cast to byte. Setting DialogResult to OK closes a modal
        /// dialog.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.Save();
            this.m_node.String = "Data:       /  /        Ora:        :  :";
            ((ClockNode) this.m_node).ClockVariable.Code = (byte) this.cmbPLC.SelectedItem;
            ((ClockNode) this.m_node).PositionDate = (byte) this.display.Areas[0].StartChar;
            ((ClockNode) this.m_node).PositionTime = (byte) this.display.Areas[1].StartChar;
            base.DialogResult = DialogResult.OK;
        }

        private void display_DragDrop(object sender, DragEventArgs e)
        {
            // Drop coordinates arrive in screen space and must be converted to display client
            // coordinates before the character lookup.
            Point point = this.display.PointToClient(new Point(e.X, e.Y));
            int num = this.display.FindSelectChar(point.X, point.Y);
            // The area must fit entirely. With Length 8 and MaxChars 40, a drop at column 32 is
            // accepted (32 + 8 = 40), but a drop at 33 is ignored.
            if ((num != -1) && ((num + this.display.Areas[this.m_selectArea].Length) <= this.display.MaxChars))
            {
                this.display.Areas[this.m_selectArea].Enable = true;
                this.display.Areas[this.m_selectArea].OldStartChar = this.display.Areas[this.m_selectArea].StartChar;
                this.display.Areas[this.m_selectArea].OldEndChar = this.display.Areas[this.m_selectArea].EndChar;
                this.display.Areas[this.m_selectArea].TestString = this.display.Areas[this.m_selectArea].TestString;
                this.display.Areas[this.m_selectArea].StartChar = num;
                // The end column is inclusive. "23:00:59" (8 chars) dropped at column 10 ends at
                // 17.
                this.display.Areas[this.m_selectArea].EndChar = this.display.Areas[this.m_selectArea].StartChar + (this.display.Areas[this.m_selectArea].TestString.Length - 1);
                this.display.ControlAreas();
                this.display.Invalidate();
            }
        }

        /// <summary>
        /// This uses the same test as the drop, so the cursor shows Move only where the drop will
        /// actually be accepted.
        /// </summary>
        private void display_DragEnter(object sender, DragEventArgs e)
        {
            Point point = this.display.PointToClient(new Point(e.X, e.Y));
            int num = this.display.FindSelectChar(point.X, point.Y);
            if (num == -1)
            {
                e.Effect = DragDropEffects.None;
            }
            else if ((num + this.display.Areas[this.m_selectArea].Length) > this.display.MaxChars)
            {
                e.Effect = DragDropEffects.None;
            }
            else
            {
                e.Effect = DragDropEffects.Move;
            }
        }

        /// <summary>
        /// This repeats the DragEnter test on every move so the effect follows the pointer.
        /// </summary>
        private void display_DragOver(object sender, DragEventArgs e)
        {
            Point point = this.display.PointToClient(new Point(e.X, e.Y));
            int num = this.display.FindSelectChar(point.X, point.Y);
            if (num == -1)
            {
                e.Effect = DragDropEffects.None;
            }
            else if ((num + this.display.Areas[this.m_selectArea].Length) > this.display.MaxChars)
            {
                e.Effect = DragDropEffects.None;
            }
            else
            {
                e.Effect = DragDropEffects.Move;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblPLC = new Label();
            this.cmbPLC = new SelectBox();
            this.txtTime = new ExTextBox();
            this.txtDate = new ExTextBox();
            this.btnReset = new exButton();
            this.label3 = new Label();
            this.tabs.SuspendLayout();
            this.tabVariables.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.pictureBox1).BeginInit();
            base.SuspendLayout();
            this.tabVariables.Controls.Add(this.label3);
            this.tabVariables.Controls.Add(this.txtTime);
            this.tabVariables.Controls.Add(this.btnReset);
            this.tabVariables.Controls.Add(this.txtDate);
            this.tabVariables.Controls.Add(this.lblPLC);
            this.tabVariables.Controls.Add(this.cmbPLC);
            this.lblPLC.ImeMode = ImeMode.NoControl;
            this.lblPLC.Location = new Point(0x13, 0x12);
            this.lblPLC.Name = "lblPLC";
            this.lblPLC.Size = new Size(0x87, 0x18);
            this.lblPLC.TabIndex = 0x4b;
            this.lblPLC.Text = "DDC Sorgente";
            this.cmbPLC.BackBorderColor = Color.Black;
            this.cmbPLC.BackColor = SystemColors.Window;
            this.cmbPLC.BackEndColor = Color.White;
            this.cmbPLC.BackStartColor = Color.CornflowerBlue;
            this.cmbPLC.BorderColor = SystemColors.AppWorkspace;
            this.cmbPLC.ButtonBorderColor = SystemColors.AppWorkspace;
            this.cmbPLC.ButtonEndColor = Color.LightBlue;
            this.cmbPLC.ButtonStartColor = Color.Navy;
            this.cmbPLC.DrawBorder = true;
            this.cmbPLC.ForeColor = SystemColors.WindowText;
            this.cmbPLC.Location = new Point(160, 0x11);
            this.cmbPLC.MaxItems = 8;
            this.cmbPLC.Name = "cmbPLC";
            this.cmbPLC.Radius = 0;
            this.cmbPLC.SelectedIndex = -1;
            this.cmbPLC.SelectedItem = null;
            this.cmbPLC.Size = new Size(0x87, 0x18);
            this.cmbPLC.TabIndex = 0x4a;
            this.txtTime.AcceptsTab = true;
            this.txtTime.BackColor = SystemColors.Window;
            this.txtTime.BorderColor = SystemColors.AppWorkspace;
            this.txtTime.BorderStyle = BorderStyle.FixedSingle;
            this.txtTime.Filter = ExTextBox.Filters.None;
            this.txtTime.ForeColor = SystemColors.WindowText;
            this.txtTime.Location = new Point(0x1c0, 0x35);
            this.txtTime.Name = "txtTime";
            this.txtTime.ReadOnly = true;
            this.txtTime.Size = new Size(0x91, 20);
            this.txtTime.TabIndex = 0x4e;
            this.txtTime.TabStop = false;
            this.txtTime.Text = "23:00:59";
            this.txtTime.TextAlign = HorizontalAlignment.Center;
            this.txtTime.Value = "23:00:59";
            this.txtTime.WordWrap = false;
            this.txtDate.AcceptsTab = true;
            this.txtDate.BackColor = SystemColors.Window;
            this.txtDate.BorderColor = SystemColors.AppWorkspace;
            this.txtDate.BorderStyle = BorderStyle.FixedSingle;
            this.txtDate.Filter = ExTextBox.Filters.None;
            this.txtDate.ForeColor = SystemColors.WindowText;
            this.txtDate.Location = new Point(0x1c0, 0x11);
            this.txtDate.Name = "txtDate";
            this.txtDate.ReadOnly = true;
            this.txtDate.Size = new Size(0x91, 20);
            this.txtDate.TabIndex = 0x4d;
            this.txtDate.TabStop = false;
            this.txtDate.Text = "Lu 13/01/09";
            this.txtDate.TextAlign = HorizontalAlignment.Center;
            this.txtDate.Value = "Lu 13/01/09";
            this.txtDate.WordWrap = false;
            this.btnReset.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnReset.BackColor = SystemColors.Control;
            this.btnReset.ButtonBorderColor = Color.FromArgb(0x70, 0x70, 0x70);
            this.btnReset.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.btnReset.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.btnReset.Caption = "Reset Posizioni";
            this.btnReset.Cursor = Cursors.Hand;
            this.btnReset.DialogResult = DialogResult.None;
            this.btnReset.ForeColor = Color.White;
            this.btnReset.Image = null;
            this.btnReset.Location = new Point(0x1c0, 0x5c);
            this.btnReset.Name = "btnReset";
            this.btnReset.Radius = 3;
            this.btnReset.Size = new Size(0x91, 0x19);
            this.btnReset.TabIndex = 0x41;
            this.btnReset.TrasparentColor = Color.Purple;
            this.label3.ImeMode = ImeMode.NoControl;
            this.label3.Location = new Point(0x1a, 0xf2);
            this.label3.Name = "label3";
            this.label3.Size = new Size(0x250, 0x16);
            this.label3.TabIndex = 0x4f;
            this.label3.Text = "Premendo il tasto destro del Mouse trascina la data o l'ora sul display per il posizionamento";
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.ClientSize = new Size(0x296, 0x25d);
            this.Cursor = Cursors.Default;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "UIPanelNodeEditClock";
            this.Text = "Menù Orologio Pannello Operatore";
            this.tabs.ResumeLayout(false);
            this.tabVariables.ResumeLayout(false);
            this.tabVariables.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)this.pictureBox1).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// A move with the left button held starts the drag. The area index and its TestString are
        /// set first, because the display's drag handlers read them while the drag runs.
        /// </summary>
        private void txtDate_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.m_selectArea = 0;
                this.display.Areas[this.m_selectArea].TestString = this.txtDate.Text;
                this.display.ControlAreas();
                this.txtDate.DoDragDrop(this.txtDate.Text, DragDropEffects.All);
            }
        }

        /// <summary>
        /// Same as the date handler, but for area 1.
        /// </summary>
        private void txtTime_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.m_selectArea = 1;
                this.display.Areas[this.m_selectArea].TestString = this.txtTime.Text;
                this.display.ControlAreas();
                this.txtTime.DoDragDrop(this.txtDate.Text, DragDropEffects.All);
            }
        }
    }
}
