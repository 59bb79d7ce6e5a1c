/*
 * Edits the settings of an inserter-style code block in a Windows Forms dialog. The constructor
 * copies the block's flags, input and output counts and numeric setpoints into the controls. It
 * then enables or disables controls depending on the block's subtype and on which of its pins are
 * already connected. Clicking OK runs btnOK_Click, which checks that the input count does not
 * exceed the output count, writes every control back to the block, and only then sets DialogResult
 * to OK. A Paint handler draws a frame around the checkbox group, and chk3's PostClick keeps the
 * delay setpoint box in step with that checkbox.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.Designer;
using PLCSketch;



namespace PLCSketch.UI
{
	public class UIInserter : UICodeBlockBase
	{

        /// <summary>
        /// Block being edited; the constructor reads its values and btnOK_Click writes them back.
        /// </summary>
        private InserterBlock m_block;
        private System.Windows.Forms.Label label2;
        private Checker chk1;
        private System.Windows.Forms.Label label1;
        private SelectBox cmbInputs;
        private System.Windows.Forms.Label label3;
        private SelectBox cmbOutputs;
        private Checker chk8;
        private Checker chk2;
        private Checker chk3;
        private Checker chk4;
        private Checker chk5;
        private Checker chk6;
        protected ExTextBox txtTO;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblMaxWaitON;
        protected ExTextBox txtMaxWaitON;
        protected ExTextBox txtMaxWaitOFF;
        private System.Windows.Forms.Label lblMaxWaitOFF;
        private System.ComponentModel.IContainer components;


        public UIInserter()
		{

            InitializeComponent();
        }

        public UIInserter(InserterBlock block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;
            

            InitializeComponent();


            // Clicking OK must not close the dialog by itself; btnOK_Click sets OK only after
            // validation passes, so a rejected input leaves the dialog open.
            this.btnOK.DialogResult = DialogResult.None;

            // Wait times accept up to 7 numeric characters, while the delay setpoint below accepts
            // up to 5.
            txtMaxWaitON.Filter = ExTextBox.Filters.Number;
            txtMaxWaitON.MaxLength = 7;
            txtMaxWaitOFF.Filter = ExTextBox.Filters.Number;
            txtMaxWaitOFF.MaxLength = 7;

            txtTO.Filter = ExTextBox.Filters.Number;
            txtTO.MaxLength = 5;
            // Items are keyed by int, so btnOK_Click casts SelectedItem straight to int.
            cmbInputs.AddItem(1, "1");
            cmbInputs.AddItem(2, "2");
            cmbInputs.AddItem(3, "3");
            cmbInputs.AddItem(4, "4");
            cmbInputs.AddItem(5, "5");
            cmbOutputs.AddItem(1, "1");
            cmbOutputs.AddItem(2, "2");
            cmbOutputs.AddItem(3, "3");
            cmbOutputs.AddItem(4, "4");
            cmbOutputs.AddItem(5, "5");

            this.Paint += new PaintEventHandler(UIInserter_Paint);

            this.chk1.Checked = m_block.ExternalCounter;
            this.chk2.Checked = m_block.DelayBetweenActivations;
            this.chk3.Checked = m_block.SPexternal;
            // The checkbox shows the inverse of OnlySetAlarms, and btnOK_Click inverts it again
            // when saving.
            this.chk4.Checked = !m_block.OnlySetAlarms;
            this.chk5.Checked = m_block.NoDelayAfterAlarm;
            this.chk6.Checked = m_block.CountEvents;
            this.chk8.Checked = m_block.Enable;
            // When the setpoint comes from outside, the internal value box is disabled;
            // chk3_PostClick keeps this in sync afterwards.
            this.txtTO.Enabled = !chk3.Checked;
            
            txtTO.Value = m_block.InternalSP;

            this.chk3.PostClick += new Checker.PostClickDelegate(chk3_PostClick);
            // Pumps blocks have only counter pins C1 and C2. If any counter pin is wired, the
            // external-counter flag is locked at its stored value.
            if(m_block is Pumps1Block||m_block is Pumps2Block)
                this.chk1.Enabled = !m_block.GetPin("C1").Connected && !m_block.GetPin("C2").Connected;
            else
                this.chk1.Enabled = !m_block.GetPin("C1").Connected && !m_block.GetPin("C2").Connected && !m_block.GetPin("C3").Connected && !m_block.GetPin("C4").Connected;
            this.chk3.Enabled = !m_block.GetPin("TO").Connected;
            // The internal event counter option is editable only when the external-counter
            // checkbox is locked, that is, when a counter pin is connected.
            this.chk6.Enabled = !this.chk1.Enabled;

            this.chk8.Enabled = !m_block.GetPin("E").Connected;
            // Outputs are selected before inputs; both come from the block's stored counts.
            cmbOutputs.SelectedItem = m_block.Outputs;
            cmbInputs.SelectedItem = m_block.Inputs;

            // Pumps blocks keep fixed input and output counts, so both selectors are disabled.
            if (m_block is Pumps1Block || m_block is Pumps2Block)
            {
                this.cmbOutputs.Enabled = false;
                this.cmbInputs.Enabled = false;
            }

            // The max-wait fields are hidden because only Inserter2Block stores TOWaitON and
            // TOWaitOFF.
            if (m_block is Inserter1Block)
            {
                this.txtMaxWaitON.Visible = false;
                this.txtMaxWaitOFF.Visible = false;
                this.lblMaxWaitON.Visible = false;
                this.lblMaxWaitOFF.Visible = false;

                if (!(m_block is Pumps1Block))
                {
                    // A connected X pin locks the input count. A connected Y, ALL, C or T pin
                    // locks the output count, so existing wiring is not invalidated.
                    if (m_block.GetPin("X1").Connected || m_block.GetPin("X2").Connected || m_block.GetPin("X3").Connected || m_block.GetPin("X4").Connected)
                        cmbInputs.Enabled = false;
                    if (m_block.GetPin("Y1").Connected || m_block.GetPin("Y2").Connected || m_block.GetPin("Y3").Connected || m_block.GetPin("Y4").Connected || m_block.GetPin("ALL1").Connected || m_block.GetPin("ALL2").Connected || m_block.GetPin("ALL3").Connected || m_block.GetPin("ALL4").Connected || m_block.GetPin("C1").Connected ||
                        m_block.GetPin("C2").Connected || m_block.GetPin("C3").Connected || m_block.GetPin("C4").Connected ||
                        m_block.GetPin("T1").Connected || m_block.GetPin("T3").Connected || m_block.GetPin("T2").Connected || m_block.GetPin("T4").Connected)
                        cmbOutputs.Enabled = false;
                }
            }

            else if (m_block is Inserter2Block)
            {
                this.txtMaxWaitON.Visible = true;
                this.txtMaxWaitOFF.Visible = true;
                this.lblMaxWaitON.Visible = true;
                this.lblMaxWaitOFF.Visible = true;

                // The cast relies on the else-if type test above.
                txtMaxWaitON.Value = ((Inserter2Block)m_block).TOWaitON;
                txtMaxWaitOFF.Value = ((Inserter2Block)m_block).TOWaitOFF;
                if (!(m_block is Pumps2Block))
                {
                    // Same locking as the Inserter1Block branch, except the output check uses F
                    // pins where that branch uses T pins.
                    if (m_block.GetPin("X1").Connected || m_block.GetPin("X2").Connected || m_block.GetPin("X3").Connected || m_block.GetPin("X4").Connected )
                        cmbInputs.Enabled = false;
                    if (m_block.GetPin("Y1").Connected || m_block.GetPin("Y2").Connected || m_block.GetPin("Y3").Connected || m_block.GetPin("Y4").Connected || m_block.GetPin("ALL1").Connected || m_block.GetPin("ALL2").Connected || m_block.GetPin("ALL3").Connected || m_block.GetPin("ALL4").Connected || m_block.GetPin("C1").Connected ||
                        m_block.GetPin("C2").Connected || m_block.GetPin("C3").Connected || m_block.GetPin("C4").Connected ||
                        m_block.GetPin("F1").Connected || m_block.GetPin("F3").Connected || m_block.GetPin("F2").Connected || m_block.GetPin("F4").Connected)
                        cmbOutputs.Enabled = false;
                }
            }
		}


		/// <summary>
		/// Clean up any resources being used.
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


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIInserter));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk8 = new RalroVio.Controls.Checker();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbInputs = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbOutputs = new RalroVio.Controls.SelectBox();
            this.chk2 = new RalroVio.Controls.Checker();
            this.chk3 = new RalroVio.Controls.Checker();
            this.chk4 = new RalroVio.Controls.Checker();
            this.chk6 = new RalroVio.Controls.Checker();
            this.chk5 = new RalroVio.Controls.Checker();
            this.txtTO = new RalroVio.Controls.ExTextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.lblMaxWaitON = new System.Windows.Forms.Label();
            this.txtMaxWaitON = new RalroVio.Controls.ExTextBox();
            this.txtMaxWaitOFF = new RalroVio.Controls.ExTextBox();
            this.lblMaxWaitOFF = new System.Windows.Forms.Label();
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
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk1
            // 
            this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk1.Caption = "Utilizza contatori esterni";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk8
            // 
            this.chk8.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk8.Caption = "Utilizza abilitazione E";
            this.chk8.Checked = false;
            this.chk8.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk8.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk8, "chk8");
            this.chk8.Name = "chk8";
            this.help.SetShowHelp(this.chk8, ((bool)(resources.GetObject("chk8.ShowHelp"))));
            this.chk8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // cmbInputs
            // 
            this.cmbInputs.BackBorderColor = System.Drawing.Color.Black;
            this.cmbInputs.BackColor = System.Drawing.SystemColors.Window;
            this.cmbInputs.BackEndColor = System.Drawing.Color.White;
            this.cmbInputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbInputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbInputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbInputs.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbInputs.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbInputs.DrawBorder = true;
            this.cmbInputs.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbInputs, "cmbInputs");
            this.cmbInputs.MaxItems = 8;
            this.cmbInputs.Name = "cmbInputs";
            this.cmbInputs.Radius = 0;
            this.cmbInputs.SelectedIndex = -1;
            this.cmbInputs.SelectedItem = null;
            this.help.SetShowHelp(this.cmbInputs, ((bool)(resources.GetObject("cmbInputs.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbOutputs
            // 
            this.cmbOutputs.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOutputs.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOutputs.BackEndColor = System.Drawing.Color.White;
            this.cmbOutputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOutputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOutputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOutputs.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOutputs.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOutputs.DrawBorder = true;
            this.cmbOutputs.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOutputs, "cmbOutputs");
            this.cmbOutputs.MaxItems = 8;
            this.cmbOutputs.Name = "cmbOutputs";
            this.cmbOutputs.Radius = 0;
            this.cmbOutputs.SelectedIndex = -1;
            this.cmbOutputs.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOutputs, ((bool)(resources.GetObject("cmbOutputs.ShowHelp"))));
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Ritardo tra due attuazioni";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk3
            // 
            this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk3.Caption = "Setpoint Ritardo esterno";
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
            this.chk4.Caption = "Allarme con rientro automatico";
            this.chk4.Checked = true;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk6
            // 
            this.chk6.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk6.Caption = "Contatore interno numero di Attuazioni";
            this.chk6.Checked = false;
            this.chk6.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk6.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk6, "chk6");
            this.chk6.Name = "chk6";
            this.help.SetShowHelp(this.chk6, ((bool)(resources.GetObject("chk6.ShowHelp"))));
            this.chk6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Nessun ritardo in caso di allarme";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtTO
            // 
            this.txtTO.AcceptsTab = true;
            this.txtTO.BackColor = System.Drawing.SystemColors.Window;
            this.txtTO.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTO.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtTO.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTO, "txtTO");
            this.txtTO.Name = "txtTO";
            this.help.SetShowHelp(this.txtTO, ((bool)(resources.GetObject("txtTO.ShowHelp"))));
            this.txtTO.Value = "";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // lblMaxWaitON
            // 
            resources.ApplyResources(this.lblMaxWaitON, "lblMaxWaitON");
            this.lblMaxWaitON.Name = "lblMaxWaitON";
            this.help.SetShowHelp(this.lblMaxWaitON, ((bool)(resources.GetObject("lblMaxWaitON.ShowHelp"))));
            // 
            // txtMaxWaitON
            // 
            this.txtMaxWaitON.AcceptsTab = true;
            this.txtMaxWaitON.BackColor = System.Drawing.SystemColors.Window;
            this.txtMaxWaitON.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtMaxWaitON.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtMaxWaitON.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtMaxWaitON.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtMaxWaitON, "txtMaxWaitON");
            this.txtMaxWaitON.Name = "txtMaxWaitON";
            this.help.SetShowHelp(this.txtMaxWaitON, ((bool)(resources.GetObject("txtMaxWaitON.ShowHelp"))));
            this.txtMaxWaitON.Value = "";
            // 
            // txtMaxWaitOFF
            // 
            this.txtMaxWaitOFF.AcceptsTab = true;
            this.txtMaxWaitOFF.BackColor = System.Drawing.SystemColors.Window;
            this.txtMaxWaitOFF.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtMaxWaitOFF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtMaxWaitOFF.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtMaxWaitOFF.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtMaxWaitOFF, "txtMaxWaitOFF");
            this.txtMaxWaitOFF.Name = "txtMaxWaitOFF";
            this.help.SetShowHelp(this.txtMaxWaitOFF, ((bool)(resources.GetObject("txtMaxWaitOFF.ShowHelp"))));
            this.txtMaxWaitOFF.Value = "";
            // 
            // lblMaxWaitOFF
            // 
            resources.ApplyResources(this.lblMaxWaitOFF, "lblMaxWaitOFF");
            this.lblMaxWaitOFF.Name = "lblMaxWaitOFF";
            this.help.SetShowHelp(this.lblMaxWaitOFF, ((bool)(resources.GetObject("lblMaxWaitOFF.ShowHelp"))));
            // 
            // UIInserter
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.txtMaxWaitOFF);
            this.Controls.Add(this.lblMaxWaitOFF);
            this.Controls.Add(this.txtMaxWaitON);
            this.Controls.Add(this.lblMaxWaitON);
            this.Controls.Add(this.txtTO);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.chk6);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.chk3);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbOutputs);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbInputs);
            this.Controls.Add(this.chk8);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIInserter";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk8, 0);
            this.Controls.SetChildIndex(this.cmbInputs, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.cmbOutputs, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.chk3, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.chk6, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.txtTO, 0);
            this.Controls.SetChildIndex(this.lblMaxWaitON, 0);
            this.Controls.SetChildIndex(this.txtMaxWaitON, 0);
            this.Controls.SetChildIndex(this.lblMaxWaitOFF, 0);
            this.Controls.SetChildIndex(this.txtMaxWaitOFF, 0);
            this.ResumeLayout(false);

    }
		#endregion

        private void UIInserter_Paint(object sender, PaintEventArgs e)
        {
            // The frame spans the txtName column from just above chk1 to just below chk8. For
            // example, chk1.Top 100 and chk8.Bottom 150 give y 98 and height 55.
            Rectangle rc = new Rectangle(this.txtName.Left, this.chk1.Top - 2, this.txtName.Width, this.chk8.Bottom - this.chk1.Top + 5);

            using (Pen box = new Pen(txtName.BorderColor))
                e.Graphics.DrawRectangle(box, rc);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Saving requires inputs <= outputs. For example, 3 inputs with 2 outputs shows the
            // error, keeps DialogResult None and writes nothing to the block.
            if ((int)cmbInputs.SelectedItem <= (int)cmbOutputs.SelectedItem)
            {
                // A zero or negative setpoint leaves the block's previous InternalSP unchanged.
                if (Convert.ToInt32(txtTO.Value) > 0)
                    m_block.InternalSP=Convert.ToInt32(txtTO.Value);
                m_block.ExternalCounter = this.chk1.Checked;
                m_block.DelayBetweenActivations = this.chk2.Checked;
                m_block.SPexternal = this.chk3.Checked;
                m_block.OnlySetAlarms = !this.chk4.Checked;
                m_block.NoDelayAfterAlarm = this.chk5.Checked;
                m_block.CountEvents = this.chk6.Checked;
                m_block.Enable = this.chk8.Checked;
                m_block.Inputs = (int)cmbInputs.SelectedItem;
                m_block.Outputs = (int)cmbOutputs.SelectedItem;
                // Any block that is not an Inserter1Block is treated as an Inserter2Block here.
                if(!(m_block is Inserter1Block))
                {
                    ((Inserter2Block)m_block).TOWaitON = Convert.ToInt32(txtMaxWaitON.Value);
                    ((Inserter2Block)m_block).TOWaitOFF = Convert.ToInt32(txtMaxWaitOFF.Value);
                }
                // Setting DialogResult here is what closes the dialog with OK.
                DialogResult = DialogResult.OK;
            }
            else { MessageBox.Show(App.Resources.GetString("MESSAGE_INSERTER_BADINOUT"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"), MessageBoxButtons.OK, MessageBoxIcon.Error); DialogResult = DialogResult.None; }
        }

        private void chk3_PostClick(object sender, EventArgs e)
        {
            // Runs after each click so the enabled state always matches the checkbox.
            this.txtTO.Enabled = !this.chk3.Checked;
        }

    }
}
