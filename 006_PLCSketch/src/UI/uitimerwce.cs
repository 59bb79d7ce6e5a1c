/*
 * Edit dialog for a timer block. The constructor copies the block's pin shapes, pin visibility,
 * timer type and setpoint into checkboxes, a select box and a numeric text box. btnOK_Click writes
 * the edited values back to the same block, and this class writes to the block nowhere else.
 * Clicking chk4 re-runs the handler that enables the timeout box, and a Paint handler draws a
 * frame around the option controls.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RalroVio;

#endregion

namespace PLCSketch.UI
{
    public class UITimerWce : UICodeBlockBase
    {
        #region Members

        /// <summary>
        /// Block being edited: read in the constructor and written only in btnOK_Click.
        /// </summary>
        TimerBlockWce m_block;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chk3;
        private System.Windows.Forms.Label label3;
        protected RalroVio.Controls.ExTextBox txtTimeout;
        private RalroVio.Controls.Checker chk4;
        private RalroVio.Controls.SelectBox cmbOperation;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.Checker chk5;

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        #endregion

        #region Constructions

        public UITimerWce()
        {
            InitializeComponent();
        }

        public UITimerWce(TimerBlockWce block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();

            m_block = block;

            cmbOperation.AddItem(TimerBlockWce.TimerTypes.Type01, App.Resources.GetString("BLOCK_TIMER_01"));
            cmbOperation.AddItem(TimerBlockWce.TimerTypes.Type02, App.Resources.GetString("BLOCK_TIMER_02"));
            cmbOperation.AddItem(TimerBlockWce.TimerTypes.Type03, App.Resources.GetString("BLOCK_TIMER_03"));

            // IN is tested with a mask rather than equality because btnOK_Click stores it as ND
            // combined with NEGATED. RESET and OUT are stored as a single shape, so they are
            // compared directly.
            chk1.Checked = ((int)m_block.GetPin("IN").Shape & 2) != 0;
            chk2.Checked = m_block.GetPin("RESET").Shape == RalroVio.Controls.Pin.PinType.NEGATED;
            chk3.Checked = m_block.GetPin("OUT").Shape == RalroVio.Controls.Pin.PinType.NEGATED;
            chk4.Checked = m_block.GetPin("T").Hide;
            chk5.Checked = !m_block.GetPin("RESET").Hide;

            // A pin that is already connected can't have its visibility changed here, so its
            // checkbox is disabled.
            chk4.Enabled = !m_block.GetPin("T").Connected;
            chk5.Enabled = !m_block.GetPin("RESET").Connected;

            // Nine digits keep any typed value at most 999,999,999, below UInt32.MaxValue of
            // 4,294,967,295, so the parse in btnOK_Click can't overflow.
            txtTimeout.MaxLength = 9;
            txtTimeout.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
            txtTimeout.Enabled = m_block.SPinternal;
            txtTimeout.Value = m_block.Setpoint;
     
            
            // The same click that hides the T pin enables the constant timeout box through this
            // handler.
            chk4.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(this.cmbTimeBase_SelectIndexChanged);
            chk5.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk5_PostClick);

            // The handlers are called directly with null arguments to bring the controls in line
            // with the loaded values. After this call the timeout box's enabled state follows
            // chk4, not SPinternal.
            cmbTimeBase_SelectIndexChanged(null, null);
            cmbOperation_SelectIndexChanged(null, null);
            chk5_PostClick(null, null);
            cmbOperation.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbOperation_SelectIndexChanged);
            // The handler is attached above, before this selection, so a selection-changed event
            // raised here updates the caption.
            cmbOperation.SelectedItem = m_block.TimerType;

            this.Paint += new PaintEventHandler(UITimerWce_Paint);
        }

        #endregion

        #region Methods

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITimerWce));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk3 = new RalroVio.Controls.Checker();
            this.chk4 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.txtTimeout = new RalroVio.Controls.ExTextBox();
            this.cmbOperation = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.chk5 = new RalroVio.Controls.Checker();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // btnOK
            // 
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Nega Reset";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk1
            // 
            this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk1.Caption = "Nega Ingresso";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk3
            // 
            this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk3.Caption = "Nega uscita";
            this.chk3.Checked = false;
            this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk3, "chk3");
            this.chk3.Name = "chk3";
            this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
            this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk4.Caption = "Utilizza timeout costante";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // txtTimeout
            // 
            this.txtTimeout.AcceptsTab = true;
            this.txtTimeout.BackColor = System.Drawing.SystemColors.Window;
            this.txtTimeout.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTimeout.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtTimeout.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTimeout, "txtTimeout");
            this.txtTimeout.Name = "txtTimeout";
            this.help.SetShowHelp(this.txtTimeout, ((bool)(resources.GetObject("txtTimeout.ShowHelp"))));
            this.txtTimeout.Value = "";
            // 
            // cmbOperation
            // 
            this.cmbOperation.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOperation.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOperation.BackEndColor = System.Drawing.Color.White;
            this.cmbOperation.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOperation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOperation.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOperation.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOperation.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOperation.DrawBorder = true;
            this.cmbOperation.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOperation, "cmbOperation");
            this.cmbOperation.MaxItems = 8;
            this.cmbOperation.Name = "cmbOperation";
            this.cmbOperation.Radius = 0;
            this.cmbOperation.SelectedIndex = -1;
            this.cmbOperation.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOperation, ((bool)(resources.GetObject("cmbOperation.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Utilizza pin di reset";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UITimerWce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbOperation);
            this.Controls.Add(this.txtTimeout);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.chk3);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UITimerWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.chk3, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.txtTimeout, 0);
            this.Controls.SetChildIndex(this.cmbOperation, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion


        void UITimerWce_Paint(object sender, PaintEventArgs e)
        {
            // The frame runs from 5 px above chk1 to 4 px below chk5, at the select box's left and
            // width. For example, chk1.Top 40 and chk5.Bottom 120 give top 35 and height 89,
            // ending at 124.
            Rectangle rec = new Rectangle(cmbOperation.Left, chk1.Top - 5, cmbOperation.Width, chk5.Bottom - chk1.Top + 9);

            using(Pen p = new Pen(cmbOperation.BorderColor))
            e.Graphics.DrawRectangle(p, rec);
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // This reverses the constructor's reads. Each checkbox picks one of two fixed shapes,
            // so any other shape loaded from the block is replaced on OK.
            if (chk1.Checked)
                m_block.GetPin("IN").Shape = RalroVio.Controls.Pin.PinType.ND | RalroVio.Controls.Pin.PinType.NEGATED;
            else
                m_block.GetPin("IN").Shape = RalroVio.Controls.Pin.PinType.ND;

            if (chk2.Checked)
                m_block.GetPin("RESET").Shape = RalroVio.Controls.Pin.PinType.NEGATED;
            else
                m_block.GetPin("RESET").Shape = RalroVio.Controls.Pin.PinType.ANALOG;

            if (chk3.Checked)
                m_block.GetPin("OUT").Shape = RalroVio.Controls.Pin.PinType.NEGATED;
            else
                m_block.GetPin("OUT").Shape = RalroVio.Controls.Pin.PinType.ANALOG;

            // The T pin is hidden when a constant timeout is used, and RESET is shown only while
            // chk5 is checked.
            m_block.GetPin("T").Hide = chk4.Checked;
            m_block.GetPin("RESET").Hide = !chk5.Checked;

            // The unboxing cast needs a selected item; the constructor selects the block's stored
            // type.
            m_block.TimerType = (TimerBlockWce.TimerTypes)cmbOperation.SelectedItem;
            // Keeps the current setpoint if the text is not a number.
            uint setpoint;
            if (UInt32.TryParse(Convert.ToString(txtTimeout.Value), out setpoint))
                m_block.Setpoint = setpoint;
        }

        #endregion

        private void cmbOperation_SelectIndexChanged(object sender, EventArgs e)
        {
            this.Text = cmbOperation.SelectedText;
        }

        private void cmbTimeBase_SelectIndexChanged(object sender, EventArgs e)
        {
            // The timeout box is editable only while chk4 is checked.
            txtTimeout.Enabled = chk4.Checked;
        }

        private void chk5_PostClick(object sender, EventArgs e)
        {
        }

    }
}
