/*
 * Edits an MxDAC3P board through a dialog with four rows, one per output, each holding a
 * travel-time list and two alignment checkboxes. The constructor that takes a PLC and board builds
 * the controls, calls Init, fills the four time lists and then loads the board's TC and Align
 * values into them. Save copies the controls back onto the board after the base save. The
 * parameterless constructor only builds the controls and loads no values.
 */
namespace PLCSketch.UI
{
    using RalroVio.Controls;
    using PLCSketch.Resources;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class UIDAC3PBoardProperties : UIBoardProperties
    {
        private System.ComponentModel.IContainer components;
        private RalroVio.Controls.SelectBox cmbCoarse1;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.Checker chkAlign01;
        private RalroVio.Controls.Checker chkAlign1001;
        private RalroVio.Controls.Checker chkAlign1002;
        private RalroVio.Controls.Checker chkAlign02;
        private RalroVio.Controls.SelectBox cmbCoarse2;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.Checker chkAlign1003;
        private RalroVio.Controls.Checker chkAlign03;
        private RalroVio.Controls.SelectBox cmbCoarse3;
        private System.Windows.Forms.Label label6;
        private RalroVio.Controls.Checker chkAlign1004;
        private RalroVio.Controls.Checker chkAlign04;
        private RalroVio.Controls.SelectBox cmbCoarse4;
        private System.Windows.Forms.Label label7;

        public UIDAC3PBoardProperties()
        {
            this.InitializeComponent();
        }

        public UIDAC3PBoardProperties(PLC plc, MxDAC3P board)
        {
            this.InitializeComponent();
            // Init runs before any values are loaded. The Align reads below go through m_board,
            // while the TC reads use the board argument.
            this.Init(plc, board);
            this.cmbCoarse1.AddItem((ushort) 0, ResStrings.STRING_3PDISABLED);
            this.cmbCoarse2.AddItem((ushort) 0, ResStrings.STRING_3PDISABLED);
            this.cmbCoarse3.AddItem((ushort) 0, ResStrings.STRING_3PDISABLED);
            this.cmbCoarse4.AddItem((ushort) 0, ResStrings.STRING_3PDISABLED);
            // Every list gets the same items: 0 for disabled, then i * 100 shown as i seconds, so
            // i = 5 stores 500 as "5 sec". The largest value, 60000 at i = 600, still fits in a
            // ushort (maximum 65535).
            for (int i = 1; i <= 600; i++)
            {
                this.cmbCoarse1.AddItem((ushort) (i * 100), i + " sec");
                this.cmbCoarse2.AddItem((ushort) (i * 100), i + " sec");
                this.cmbCoarse3.AddItem((ushort) (i * 100), i + " sec");
                this.cmbCoarse4.AddItem((ushort) (i * 100), i + " sec");
            }
            // The selection is set by item value, so the board's TC values share these units: 0 or
            // a multiple of 100.
            this.cmbCoarse1.SelectedItem = board.TC1;
            this.cmbCoarse2.SelectedItem = board.TC2;
            this.cmbCoarse3.SelectedItem = board.TC3;
            this.cmbCoarse4.SelectedItem = board.TC4;
            this.chkAlign01.Checked = (this.m_board as MxDAC3P).Align01;
            this.chkAlign02.Checked = (this.m_board as MxDAC3P).Align02;
            this.chkAlign03.Checked = (this.m_board as MxDAC3P).Align03;
            this.chkAlign04.Checked = (this.m_board as MxDAC3P).Align04;
            this.chkAlign1001.Checked = (this.m_board as MxDAC3P).Align1001;
            this.chkAlign1002.Checked = (this.m_board as MxDAC3P).Align1002;
            this.chkAlign1003.Checked = (this.m_board as MxDAC3P).Align1003;
            this.chkAlign1004.Checked = (this.m_board as MxDAC3P).Align1004;
        }

        /// <summary>
        /// The components container is released only on an explicit dispose; the base class then
        /// disposes its own parts.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out four rows 30 pixels apart, at y = 18, 48, 78 and 108. Each row has its label at
        /// x = 8, its list at x = 146, the 0% box at x = 262 and the 100% box at x = 349. Layout
        /// stays suspended on the tab control, the board tab and the form until all controls are
        /// set.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmbCoarse1 = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.chkAlign01 = new RalroVio.Controls.Checker();
            this.chkAlign1001 = new RalroVio.Controls.Checker();
            this.chkAlign1002 = new RalroVio.Controls.Checker();
            this.chkAlign02 = new RalroVio.Controls.Checker();
            this.cmbCoarse2 = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.chkAlign1003 = new RalroVio.Controls.Checker();
            this.chkAlign03 = new RalroVio.Controls.Checker();
            this.cmbCoarse3 = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.chkAlign1004 = new RalroVio.Controls.Checker();
            this.chkAlign04 = new RalroVio.Controls.Checker();
            this.cmbCoarse4 = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.tabControl1.SuspendLayout();
            this.tabBoard.SuspendLayout();
            base.SuspendLayout();
            this.tabControl1.Size = new System.Drawing.Size(0x1ca, 0x154);
            this.tabPage1.Size = new System.Drawing.Size(0x1c2, 0x13a);
            this.tabBoard.Controls.Add(this.chkAlign1004);
            this.tabBoard.Controls.Add(this.chkAlign04);
            this.tabBoard.Controls.Add(this.cmbCoarse4);
            this.tabBoard.Controls.Add(this.label7);
            this.tabBoard.Controls.Add(this.chkAlign1003);
            this.tabBoard.Controls.Add(this.chkAlign03);
            this.tabBoard.Controls.Add(this.cmbCoarse3);
            this.tabBoard.Controls.Add(this.label6);
            this.tabBoard.Controls.Add(this.chkAlign1002);
            this.tabBoard.Controls.Add(this.chkAlign02);
            this.tabBoard.Controls.Add(this.cmbCoarse2);
            this.tabBoard.Controls.Add(this.label5);
            this.tabBoard.Controls.Add(this.chkAlign1001);
            this.tabBoard.Controls.Add(this.chkAlign01);
            this.tabBoard.Controls.Add(this.cmbCoarse1);
            this.tabBoard.Controls.Add(this.label4);
            this.tabBoard.Size = new System.Drawing.Size(0x1c2, 0x13a);
            this.cmbCoarse1.BackBorderColor = Color.Black;
            this.cmbCoarse1.BackColor = SystemColors.Window;
            this.cmbCoarse1.BackEndColor = SystemColors.ControlLightLight;
            this.cmbCoarse1.BackStartColor = SystemColors.ControlLight;
            this.cmbCoarse1.BorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse1.ButtonBorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse1.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.cmbCoarse1.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.cmbCoarse1.DrawBorder = true;
            this.cmbCoarse1.ForeColor = SystemColors.WindowText;
            this.cmbCoarse1.Location = new Point(0x92, 0x12);
            this.cmbCoarse1.MaxItems = 8;
            this.cmbCoarse1.Name = "cmbCoarse1";
            this.cmbCoarse1.Radius = 0;
            this.cmbCoarse1.SelectedIndex = -1;
            this.cmbCoarse1.SelectedItem = null;
            this.cmbCoarse1.Size = new System.Drawing.Size(110, 0x18);
            this.cmbCoarse1.TabIndex = 0x31;
            this.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label4.Location = new Point(8, 20);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(0x84, 0x15);
            this.label4.TabIndex = 0x30;
            this.label4.Text = "Tempo di Corsa Uscita 1";
            this.chkAlign01.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign01.Caption = "Allinea 0%";
            this.chkAlign01.Checked = false;
            this.chkAlign01.CheckerColor = SystemColors.WindowText;
            this.chkAlign01.ForeColor = SystemColors.WindowText;
            this.chkAlign01.Location = new Point(0x106, 0x12);
            this.chkAlign01.Name = "chkAlign01";
            this.chkAlign01.Size = new System.Drawing.Size(80, 0x12);
            this.chkAlign01.TabIndex = 0x38;
            this.chkAlign01.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.chkAlign1001.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign1001.Caption = "Allinea 100%";
            this.chkAlign1001.Checked = false;
            this.chkAlign1001.CheckerColor = SystemColors.WindowText;
            this.chkAlign1001.ForeColor = SystemColors.WindowText;
            this.chkAlign1001.Location = new Point(0x15d, 0x12);
            this.chkAlign1001.Name = "chkAlign1001";
            this.chkAlign1001.Size = new System.Drawing.Size(0x5f, 0x12);
            this.chkAlign1001.TabIndex = 0x39;
            this.chkAlign1001.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.chkAlign1002.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign1002.Caption = "Allinea 100%";
            this.chkAlign1002.Checked = false;
            this.chkAlign1002.CheckerColor = SystemColors.WindowText;
            this.chkAlign1002.ForeColor = SystemColors.WindowText;
            this.chkAlign1002.Location = new Point(0x15d, 0x30);
            this.chkAlign1002.Name = "chkAlign1002";
            this.chkAlign1002.Size = new System.Drawing.Size(0x5f, 0x12);
            this.chkAlign1002.TabIndex = 0x3d;
            this.chkAlign1002.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.chkAlign02.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign02.Caption = "Allinea 0%";
            this.chkAlign02.Checked = false;
            this.chkAlign02.CheckerColor = SystemColors.WindowText;
            this.chkAlign02.ForeColor = SystemColors.WindowText;
            this.chkAlign02.Location = new Point(0x106, 0x30);
            this.chkAlign02.Name = "chkAlign02";
            this.chkAlign02.Size = new System.Drawing.Size(80, 0x12);
            this.chkAlign02.TabIndex = 0x3c;
            this.chkAlign02.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.cmbCoarse2.BackBorderColor = Color.Black;
            this.cmbCoarse2.BackColor = SystemColors.Window;
            this.cmbCoarse2.BackEndColor = SystemColors.ControlLightLight;
            this.cmbCoarse2.BackStartColor = SystemColors.ControlLight;
            this.cmbCoarse2.BorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse2.ButtonBorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse2.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.cmbCoarse2.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.cmbCoarse2.DrawBorder = true;
            this.cmbCoarse2.ForeColor = SystemColors.WindowText;
            this.cmbCoarse2.Location = new Point(0x92, 0x30);
            this.cmbCoarse2.MaxItems = 8;
            this.cmbCoarse2.Name = "cmbCoarse2";
            this.cmbCoarse2.Radius = 0;
            this.cmbCoarse2.SelectedIndex = -1;
            this.cmbCoarse2.SelectedItem = null;
            this.cmbCoarse2.Size = new System.Drawing.Size(110, 0x18);
            this.cmbCoarse2.TabIndex = 0x3b;
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new Point(8, 50);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(0x84, 0x15);
            this.label5.TabIndex = 0x3a;
            this.label5.Text = "Tempo di Corsa Uscita 2";
            this.chkAlign1003.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign1003.Caption = "Allinea 100%";
            this.chkAlign1003.Checked = false;
            this.chkAlign1003.CheckerColor = SystemColors.WindowText;
            this.chkAlign1003.ForeColor = SystemColors.WindowText;
            this.chkAlign1003.Location = new Point(0x15d, 0x4e);
            this.chkAlign1003.Name = "chkAlign1003";
            this.chkAlign1003.Size = new System.Drawing.Size(0x5f, 0x12);
            this.chkAlign1003.TabIndex = 0x41;
            this.chkAlign1003.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.chkAlign03.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign03.Caption = "Allinea 0%";
            this.chkAlign03.Checked = false;
            this.chkAlign03.CheckerColor = SystemColors.WindowText;
            this.chkAlign03.ForeColor = SystemColors.WindowText;
            this.chkAlign03.Location = new Point(0x106, 0x4e);
            this.chkAlign03.Name = "chkAlign03";
            this.chkAlign03.Size = new System.Drawing.Size(80, 0x12);
            this.chkAlign03.TabIndex = 0x40;
            this.chkAlign03.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.cmbCoarse3.BackBorderColor = Color.Black;
            this.cmbCoarse3.BackColor = SystemColors.Window;
            this.cmbCoarse3.BackEndColor = SystemColors.ControlLightLight;
            this.cmbCoarse3.BackStartColor = SystemColors.ControlLight;
            this.cmbCoarse3.BorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse3.ButtonBorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse3.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.cmbCoarse3.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.cmbCoarse3.DrawBorder = true;
            this.cmbCoarse3.ForeColor = SystemColors.WindowText;
            this.cmbCoarse3.Location = new Point(0x92, 0x4e);
            this.cmbCoarse3.MaxItems = 8;
            this.cmbCoarse3.Name = "cmbCoarse3";
            this.cmbCoarse3.Radius = 0;
            this.cmbCoarse3.SelectedIndex = -1;
            this.cmbCoarse3.SelectedItem = null;
            this.cmbCoarse3.Size = new System.Drawing.Size(110, 0x18);
            this.cmbCoarse3.TabIndex = 0x3f;
            this.label6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label6.Location = new Point(8, 80);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(0x84, 0x15);
            this.label6.TabIndex = 0x3e;
            this.label6.Text = "Tempo di Corsa Uscita 3";
            this.chkAlign1004.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign1004.Caption = "Allinea 100%";
            this.chkAlign1004.Checked = false;
            this.chkAlign1004.CheckerColor = SystemColors.WindowText;
            this.chkAlign1004.ForeColor = SystemColors.WindowText;
            this.chkAlign1004.Location = new Point(0x15d, 0x6c);
            this.chkAlign1004.Name = "chkAlign1004";
            this.chkAlign1004.Size = new System.Drawing.Size(0x5f, 0x12);
            this.chkAlign1004.TabIndex = 0x45;
            this.chkAlign1004.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.chkAlign04.BorderColor = Color.FromArgb(0xe0, 0xe0, 0xe0);
            this.chkAlign04.Caption = "Allinea 0%";
            this.chkAlign04.Checked = false;
            this.chkAlign04.CheckerColor = SystemColors.WindowText;
            this.chkAlign04.ForeColor = SystemColors.WindowText;
            this.chkAlign04.Location = new Point(0x106, 0x6c);
            this.chkAlign04.Name = "chkAlign04";
            this.chkAlign04.Size = new System.Drawing.Size(80, 0x12);
            this.chkAlign04.TabIndex = 0x44;
            this.chkAlign04.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.cmbCoarse4.BackBorderColor = Color.Black;
            this.cmbCoarse4.BackColor = SystemColors.Window;
            this.cmbCoarse4.BackEndColor = SystemColors.ControlLightLight;
            this.cmbCoarse4.BackStartColor = SystemColors.ControlLight;
            this.cmbCoarse4.BorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse4.ButtonBorderColor = SystemColors.AppWorkspace;
            this.cmbCoarse4.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.cmbCoarse4.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.cmbCoarse4.DrawBorder = true;
            this.cmbCoarse4.ForeColor = SystemColors.WindowText;
            this.cmbCoarse4.Location = new Point(0x92, 0x6c);
            this.cmbCoarse4.MaxItems = 8;
            this.cmbCoarse4.Name = "cmbCoarse4";
            this.cmbCoarse4.Radius = 0;
            this.cmbCoarse4.SelectedIndex = -1;
            this.cmbCoarse4.SelectedItem = null;
            this.cmbCoarse4.Size = new System.Drawing.Size(110, 0x18);
            this.cmbCoarse4.TabIndex = 0x43;
            this.label7.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label7.Location = new Point(8, 110);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(0x84, 0x15);
            this.label7.TabIndex = 0x42;
            this.label7.Text = "Tempo di Corsa Uscita 4";
            base.ClientSize = new System.Drawing.Size(0x1ca, 0x187);
            this.help.SetHelpKeyword(this, "ddccomposer.htm");
            this.help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            base.Name = "UIDAC3PBoardProperties";
            this.help.SetShowHelp(this, true);
            this.tabControl1.ResumeLayout(false);
            this.tabBoard.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        /// <summary>
        /// The base save runs first. Each unboxing cast needs its list to hold a ushort selection.
        /// DialogResult is set to OK only after every value has been written.
        /// </summary>
        protected override void Save()
        {
            base.Save();
            (this.m_board as MxDAC3P).TC1 = (ushort) this.cmbCoarse1.SelectedItem;
            (this.m_board as MxDAC3P).TC2 = (ushort) this.cmbCoarse2.SelectedItem;
            (this.m_board as MxDAC3P).TC3 = (ushort) this.cmbCoarse3.SelectedItem;
            (this.m_board as MxDAC3P).TC4 = (ushort) this.cmbCoarse4.SelectedItem;
            (this.m_board as MxDAC3P).Align01 = this.chkAlign01.Checked;
            (this.m_board as MxDAC3P).Align02 = this.chkAlign02.Checked;
            (this.m_board as MxDAC3P).Align03 = this.chkAlign03.Checked;
            (this.m_board as MxDAC3P).Align04 = this.chkAlign04.Checked;
            (this.m_board as MxDAC3P).Align1001 = this.chkAlign1001.Checked;
            (this.m_board as MxDAC3P).Align1002 = this.chkAlign1002.Checked;
            (this.m_board as MxDAC3P).Align1003 = this.chkAlign1003.Checked;
            (this.m_board as MxDAC3P).Align1004 = this.chkAlign1004.Checked;
            base.DialogResult = DialogResult.OK;
        }
    }
}
