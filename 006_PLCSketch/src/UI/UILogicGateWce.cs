/*
 * Provides the property editor dialog for a logic-gate block. The two-argument constructor fills
 * the operation and output select boxes from the block. It then picks a layout from the block's
 * runtime type: NotBitBlockWce and MoveBitBlockWce get a reduced form, and any other gate loads
 * its input count and per-pin negation through CheckInputs. Nothing goes back to the block until
 * the OK click handler runs SaveInputs and stores gate type, output type and the Y pin shape. All
 * handlers read the shared m_block field, and the paint handler frames the negation checkboxes
 * only for ordinary gates.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    /// <summary>
    /// A generic interface representative for all the gate based Codeblocks.
    /// </summary>

    public class UILogicGateWce : UICodeBlockBase
    {
        /// <summary>
        /// The block being edited; only the two-argument constructor assigns it, and the paint and
        /// OK handlers read it.
        /// </summary>
        private LogicGateBlockWce m_block;

        private RalroVio.Controls.SelectBox cmbOperation;
        private RalroVio.Controls.Checker chkNegX2;
        private RalroVio.Controls.Checker chkNegX1;
        private RalroVio.Controls.Checker chkNegY;
        private System.Windows.Forms.Label lblOperation;
        private System.Windows.Forms.Label lblNegate;
        private RalroVio.Controls.SelectBox cmbOutput;
        private System.Windows.Forms.Label lblOutput;
        private System.Windows.Forms.Label lblNInputs;
        private RalroVio.Controls.SelectBox cmbNInputs;
        private RalroVio.Controls.Checker chkNegX4;
        private RalroVio.Controls.Checker chkNegX3;
        private RalroVio.Controls.Checker chkNegX8;
        private RalroVio.Controls.Checker chkNegX7;
        private RalroVio.Controls.Checker chkNegX6;
        private RalroVio.Controls.Checker chkNegX5;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Builds the controls only: no block is bound, the select boxes stay empty and no paint
        /// handler is attached.
        /// </summary>
        public UILogicGateWce()
        {
            InitializeComponent();
        }

        public UILogicGateWce(LogicGateBlockWce block, FBDProgram program)
            : base(block, program)
        {
            // Must run before any AddItem call below, because the select boxes are created inside
            // InitializeComponent.
            InitializeComponent();
            m_block = block;

            // Populate the combobox.
            cmbOperation.AddItem(LogicGateBlockWce.GateTypes.AND, "AND");
            cmbOperation.AddItem(LogicGateBlockWce.GateTypes.OR, "OR");
            cmbOperation.AddItem(LogicGateBlockWce.GateTypes.XOR, "XOR");

            cmbOutput.AddItem(LogicGateBlockWce.OutputTypes.NORMAL, App.Resources.GetString("STRING_LOGICGATE_OUTNORMAL"));
            cmbOutput.AddItem(LogicGateBlockWce.OutputTypes.ONLYSET, App.Resources.GetString("STRING_LOGICGATE_ONLYSET"));
            cmbOutput.AddItem(LogicGateBlockWce.OutputTypes.ONLYRESET, App.Resources.GetString("STRING_LOGICGATE_ONLYRESET"));
            cmbOutput.AddItem(LogicGateBlockWce.OutputTypes.ONLYCHANGE, App.Resources.GetString("STRING_LOGICGATE_ONLYCHANGE"));

            // Selected after the four AddItem calls so the block's current output type matches an
            // item already in the list.
            cmbOutput.SelectedItem = m_block.OutputType;

            // Not the most elegant way to change the property editor for these blocks.
            if (block is NotBitBlockWce)
            {
                chkNegX1.Visible = false;
                chkNegX2.Visible = false;
                chkNegX3.Visible = false;
                chkNegX4.Visible = false;
                chkNegX5.Visible = false;
                chkNegX6.Visible = false;
                chkNegX7.Visible = false;
                chkNegX8.Visible = false;
                cmbNInputs.Visible = false;

                lblOperation.Visible = false;
                cmbOperation.Visible = false;

                lblNInputs.Visible = false;

                chkNegY.Visible = false;
                lblNegate.Visible = false;
                                
                // For the NOT block the hidden Y negation box is forced on, so the OK handler
                // always writes Out_Not to pin Y.
                chkNegY.Checked = true;

                this.Height = 190;

                // The output select box and its label move into the slot of the hidden operation
                // row. Together with the 190 height, this closes the gap left in the form.
                cmbOutput.Location = cmbOperation.Location;
                lblOutput.Location = lblOperation.Location;
            }
            else if (block is MoveBitBlockWce)
            {

                /*testo di intestazione*/
                this.Text = App.Resources.GetString("STRING_MOVE");

                chkNegX1.Visible = false;
                chkNegX2.Visible = false;
                chkNegX3.Visible = false;
                chkNegX4.Visible = false;
                chkNegX5.Visible = false;
                chkNegX6.Visible = false;
                chkNegX7.Visible = false;
                chkNegX8.Visible = false;

                lblOperation.Visible = false;
                cmbOperation.Visible = false;

                cmbNInputs.Visible = false;
                lblNInputs.Visible = false;

                chkNegY.Visible = false;
                // For the move block the hidden Y negation box is forced off, so the OK handler
                // always writes Out_Normal to pin Y.
                chkNegY.Checked = false;
                lblNegate.Visible = false;

                cmbOutput.Location = cmbOperation.Location;
                lblOutput.Location = lblOperation.Location;

                this.Height = 190;
            }
            else
            {
                // Populate the inputs section 
                CheckInputs();

                // Reads the current Y pin shape so that reopening the dialog shows the negation
                // already applied.
                if (m_block.GetPin("Y").Shape == Pin.PinType.Out_Not)
                    chkNegY.Checked = true;
                else
                    chkNegY.Checked = false;

                // Set the combobox back to its correct position.
                cmbOperation.SelectedItem = m_block.GateType;

                // Once one input is connected, the number variable cannot be changed.
                if (m_block.GetPin("X1").Connected ||
                    m_block.GetPin("X2").Connected ||
                    m_block.GetPin("X3").Connected ||
                    m_block.GetPin("X4").Connected ||
                    m_block.GetPin("X5").Connected ||
                    m_block.GetPin("X6").Connected ||
                    m_block.GetPin("X7").Connected ||
                    m_block.GetPin("X8").Connected)
                    cmbNInputs.Enabled = false;
                else
                    cmbNInputs.Enabled = true;
            }


            // The paint handler is attached only here, so a dialog made with the parameterless
            // constructor draws no frame.
            Paint += new PaintEventHandler(UILogicGateWce_Paint);
        }


        /// <summary>
        /// Fills the input count box with 2 to 8 and hides all eight negation checkboxes. It then
        /// shows X1..XN for N = NInputs, ticking each one whose pin shape is In_Not. For example,
        /// NInputs = 3 shows X1 to X3 with their pin states and leaves X4 to X8 hidden. Each call
        /// appends items, and it is called once, from the constructor.
        /// </summary>
        void CheckInputs()
        {
            for (int i = 2; i <= 8; i++)
            {
                cmbNInputs.AddItem(i, i.ToString());
            }

            chkNegX1.Visible = false;
            chkNegX2.Visible = false;
            chkNegX3.Visible = false;
            chkNegX4.Visible = false;
            chkNegX5.Visible = false;
            chkNegX6.Visible = false;
            chkNegX7.Visible = false;
            chkNegX8.Visible = false;

            cmbNInputs.SelectedItem = m_block.NInputs;

            if (m_block.NInputs >= 1)
            {
                chkNegX1.Visible = true;
                if (m_block.GetPin("X1").Shape == Pin.PinType.In_Not)
                    chkNegX1.Checked = true;
                else
                    chkNegX1.Checked = false;
            }
            if (m_block.NInputs >= 2)
            {
                chkNegX2.Visible = true;
                if (m_block.GetPin("X2").Shape == Pin.PinType.In_Not)
                    chkNegX2.Checked = true;
                else
                    chkNegX2.Checked = false;
            }
            if (m_block.NInputs >= 3)
            {
                chkNegX3.Visible = true;
                if (m_block.GetPin("X3").Shape == Pin.PinType.In_Not)
                    chkNegX3.Checked = true;
                else
                    chkNegX3.Checked = false;
            }
            if (m_block.NInputs >= 4)
            {
                chkNegX4.Visible = true;
                if (m_block.GetPin("X4").Shape == Pin.PinType.In_Not)
                    chkNegX4.Checked = true;
                else
                    chkNegX4.Checked = false;
            }
            if (m_block.NInputs >= 5)
            {
                chkNegX5.Visible = true;
                if (m_block.GetPin("X5").Shape == Pin.PinType.In_Not)
                    chkNegX5.Checked = true;
                else
                    chkNegX5.Checked = false;
            }
            if (m_block.NInputs >= 6)
            {
                chkNegX6.Visible = true;
                if (m_block.GetPin("X6").Shape == Pin.PinType.In_Not)
                    chkNegX6.Checked = true;
                else
                    chkNegX6.Checked = false;
            }
            if (m_block.NInputs >= 7)
            {
                chkNegX7.Visible = true;
                if (m_block.GetPin("X7").Shape == Pin.PinType.In_Not)
                    chkNegX7.Checked = true;
                else
                    chkNegX7.Checked = false;
            }
            if (m_block.NInputs >= 8)
            {
                chkNegX8.Visible = true;
                if (m_block.GetPin("X8").Shape == Pin.PinType.In_Not)
                    chkNegX8.Checked = true;
                else
                    chkNegX8.Checked = false;
            }

        }

        void SaveInputs()
        {
            // The count is written to the block first, so the tests below use the newly chosen
            // count rather than the old one.
            m_block.NInputs = (int)cmbNInputs.SelectedItem;

            // Only pins up to the new count are updated. If the count drops from 5 to 3, pins X4
            // and X5 keep whatever shape they had before.
            if (m_block.NInputs >= 1)
            {
                if (chkNegX1.Checked)
                    m_block.GetPin("X1").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X1").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 2)
            {
                if (chkNegX2.Checked)
                    m_block.GetPin("X2").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X2").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 3)
            {
                if (chkNegX3.Checked)
                    m_block.GetPin("X3").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X3").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 4)
            {
                if (chkNegX4.Checked)
                    m_block.GetPin("X4").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X4").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 5)
            {
                if (chkNegX5.Checked)
                    m_block.GetPin("X5").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X5").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 6)
            {
                if (chkNegX6.Checked)
                    m_block.GetPin("X6").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X6").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 7)
            {
                if (chkNegX7.Checked)
                    m_block.GetPin("X7").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X7").Shape = Pin.PinType.In_Normal;
            }
            if (m_block.NInputs >= 8)
            {
                if (chkNegX8.Checked)
                    m_block.GetPin("X8").Shape = Pin.PinType.In_Not;
                else
                    m_block.GetPin("X8").Shape = Pin.PinType.In_Normal;
            }




        }

        #region __ Component Designer generated code __ //

        /// <summary>
        /// Disposes the container of designer components before letting the base class release the
        /// form itself.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the gate-specific controls and applies their layout and text from the form's
        /// resources. It also wires the OK button to btnOK_Click and moves each control to the
        /// front of the z-order with SetChildIndex(…, 0).
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UILogicGateWce));
            this.cmbOperation = new RalroVio.Controls.SelectBox();
            this.lblOperation = new System.Windows.Forms.Label();
            this.lblNegate = new System.Windows.Forms.Label();
            this.chkNegX2 = new RalroVio.Controls.Checker();
            this.chkNegX1 = new RalroVio.Controls.Checker();
            this.chkNegY = new RalroVio.Controls.Checker();
            this.lblOutput = new System.Windows.Forms.Label();
            this.cmbOutput = new RalroVio.Controls.SelectBox();
            this.lblNInputs = new System.Windows.Forms.Label();
            this.cmbNInputs = new RalroVio.Controls.SelectBox();
            this.chkNegX4 = new RalroVio.Controls.Checker();
            this.chkNegX3 = new RalroVio.Controls.Checker();
            this.chkNegX8 = new RalroVio.Controls.Checker();
            this.chkNegX7 = new RalroVio.Controls.Checker();
            this.chkNegX6 = new RalroVio.Controls.Checker();
            this.chkNegX5 = new RalroVio.Controls.Checker();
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
            // lblOperation
            // 
            resources.ApplyResources(this.lblOperation, "lblOperation");
            this.lblOperation.Name = "lblOperation";
            this.help.SetShowHelp(this.lblOperation, ((bool)(resources.GetObject("lblOperation.ShowHelp"))));
            // 
            // lblNegate
            // 
            resources.ApplyResources(this.lblNegate, "lblNegate");
            this.lblNegate.Name = "lblNegate";
            this.help.SetShowHelp(this.lblNegate, ((bool)(resources.GetObject("lblNegate.ShowHelp"))));
            // 
            // chkNegX2
            // 
            this.chkNegX2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX2.Caption = "Nega ingresso X2";
            this.chkNegX2.Checked = false;
            this.chkNegX2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX2, "chkNegX2");
            this.chkNegX2.Name = "chkNegX2";
            this.help.SetShowHelp(this.chkNegX2, ((bool)(resources.GetObject("chkNegX2.ShowHelp"))));
            this.chkNegX2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX1
            // 
            this.chkNegX1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX1.Caption = "Nega Ingresso X1";
            this.chkNegX1.Checked = false;
            this.chkNegX1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX1, "chkNegX1");
            this.chkNegX1.Name = "chkNegX1";
            this.help.SetShowHelp(this.chkNegX1, ((bool)(resources.GetObject("chkNegX1.ShowHelp"))));
            this.chkNegX1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegY
            // 
            this.chkNegY.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegY.Caption = "Nega uscita Y";
            this.chkNegY.Checked = false;
            this.chkNegY.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegY.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegY, "chkNegY");
            this.chkNegY.Name = "chkNegY";
            this.help.SetShowHelp(this.chkNegY, ((bool)(resources.GetObject("chkNegY.ShowHelp"))));
            this.chkNegY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblOutput
            // 
            resources.ApplyResources(this.lblOutput, "lblOutput");
            this.lblOutput.Name = "lblOutput";
            this.help.SetShowHelp(this.lblOutput, ((bool)(resources.GetObject("lblOutput.ShowHelp"))));
            // 
            // cmbOutput
            // 
            this.cmbOutput.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOutput.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOutput.BackEndColor = System.Drawing.Color.White;
            this.cmbOutput.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOutput.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOutput.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOutput.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOutput.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOutput.DrawBorder = true;
            this.cmbOutput.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOutput, "cmbOutput");
            this.cmbOutput.MaxItems = 8;
            this.cmbOutput.Name = "cmbOutput";
            this.cmbOutput.Radius = 0;
            this.cmbOutput.SelectedIndex = -1;
            this.cmbOutput.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOutput, ((bool)(resources.GetObject("cmbOutput.ShowHelp"))));
            // 
            // lblNInputs
            // 
            resources.ApplyResources(this.lblNInputs, "lblNInputs");
            this.lblNInputs.Name = "lblNInputs";
            this.help.SetShowHelp(this.lblNInputs, ((bool)(resources.GetObject("lblNInputs.ShowHelp"))));
            // 
            // cmbNInputs
            // 
            this.cmbNInputs.BackBorderColor = System.Drawing.Color.Black;
            this.cmbNInputs.BackColor = System.Drawing.SystemColors.Window;
            this.cmbNInputs.BackEndColor = System.Drawing.Color.White;
            this.cmbNInputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbNInputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbNInputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbNInputs.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbNInputs.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbNInputs.DrawBorder = true;
            this.cmbNInputs.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbNInputs, "cmbNInputs");
            this.cmbNInputs.MaxItems = 8;
            this.cmbNInputs.Name = "cmbNInputs";
            this.cmbNInputs.Radius = 0;
            this.cmbNInputs.SelectedIndex = -1;
            this.cmbNInputs.SelectedItem = null;
            this.help.SetShowHelp(this.cmbNInputs, ((bool)(resources.GetObject("cmbNInputs.ShowHelp"))));
            // 
            // chkNegX4
            // 
            this.chkNegX4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX4.Caption = "Nega ingresso X4";
            this.chkNegX4.Checked = false;
            this.chkNegX4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX4, "chkNegX4");
            this.chkNegX4.Name = "chkNegX4";
            this.help.SetShowHelp(this.chkNegX4, ((bool)(resources.GetObject("chkNegX4.ShowHelp"))));
            this.chkNegX4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX3
            // 
            this.chkNegX3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX3.Caption = "Nega Ingresso X3";
            this.chkNegX3.Checked = false;
            this.chkNegX3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX3, "chkNegX3");
            this.chkNegX3.Name = "chkNegX3";
            this.help.SetShowHelp(this.chkNegX3, ((bool)(resources.GetObject("chkNegX3.ShowHelp"))));
            this.chkNegX3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX8
            // 
            this.chkNegX8.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX8.Caption = "Nega ingresso X8";
            this.chkNegX8.Checked = false;
            this.chkNegX8.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX8.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX8, "chkNegX8");
            this.chkNegX8.Name = "chkNegX8";
            this.help.SetShowHelp(this.chkNegX8, ((bool)(resources.GetObject("chkNegX8.ShowHelp"))));
            this.chkNegX8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX7
            // 
            this.chkNegX7.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX7.Caption = "Nega Ingresso X7";
            this.chkNegX7.Checked = false;
            this.chkNegX7.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX7.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX7, "chkNegX7");
            this.chkNegX7.Name = "chkNegX7";
            this.help.SetShowHelp(this.chkNegX7, ((bool)(resources.GetObject("chkNegX7.ShowHelp"))));
            this.chkNegX7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX6
            // 
            this.chkNegX6.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX6.Caption = "Nega ingresso X6";
            this.chkNegX6.Checked = false;
            this.chkNegX6.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX6.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX6, "chkNegX6");
            this.chkNegX6.Name = "chkNegX6";
            this.help.SetShowHelp(this.chkNegX6, ((bool)(resources.GetObject("chkNegX6.ShowHelp"))));
            this.chkNegX6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNegX5
            // 
            this.chkNegX5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkNegX5.Caption = "Nega Ingresso X5";
            this.chkNegX5.Checked = false;
            this.chkNegX5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNegX5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNegX5, "chkNegX5");
            this.chkNegX5.Name = "chkNegX5";
            this.help.SetShowHelp(this.chkNegX5, ((bool)(resources.GetObject("chkNegX5.ShowHelp"))));
            this.chkNegX5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkNegX8);
            this.Controls.Add(this.chkNegX7);
            this.Controls.Add(this.chkNegX6);
            this.Controls.Add(this.chkNegX5);
            this.Controls.Add(this.chkNegX4);
            this.Controls.Add(this.chkNegX3);
            this.Controls.Add(this.lblNInputs);
            this.Controls.Add(this.cmbNInputs);
            this.Controls.Add(this.lblOutput);
            this.Controls.Add(this.cmbOutput);
            this.Controls.Add(this.chkNegY);
            this.Controls.Add(this.chkNegX2);
            this.Controls.Add(this.chkNegX1);
            this.Controls.Add(this.lblNegate);
            this.Controls.Add(this.lblOperation);
            this.Controls.Add(this.cmbOperation);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UILogicGateWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbOperation, 0);
            this.Controls.SetChildIndex(this.lblOperation, 0);
            this.Controls.SetChildIndex(this.lblNegate, 0);
            this.Controls.SetChildIndex(this.chkNegX1, 0);
            this.Controls.SetChildIndex(this.chkNegX2, 0);
            this.Controls.SetChildIndex(this.chkNegY, 0);
            this.Controls.SetChildIndex(this.cmbOutput, 0);
            this.Controls.SetChildIndex(this.lblOutput, 0);
            this.Controls.SetChildIndex(this.cmbNInputs, 0);
            this.Controls.SetChildIndex(this.lblNInputs, 0);
            this.Controls.SetChildIndex(this.chkNegX3, 0);
            this.Controls.SetChildIndex(this.chkNegX4, 0);
            this.Controls.SetChildIndex(this.chkNegX5, 0);
            this.Controls.SetChildIndex(this.chkNegX6, 0);
            this.Controls.SetChildIndex(this.chkNegX7, 0);
            this.Controls.SetChildIndex(this.chkNegX8, 0);
            this.ResumeLayout(false);

        }
        #endregion __ Component Designer generated code __ //

        /// <summary>
        /// Draws a border in the operation box's border colour around the negation checkboxes,
        /// spanning the operation box's width.
        /// </summary>
        private void UILogicGateWce_Paint(object sender, PaintEventArgs e)
        {
            Rectangle r;
            // The move and NOT blocks return before drawing, because their negation checkboxes are
            // hidden.
            if (m_block is MoveBitBlockWce || m_block is NotBitBlockWce)
            {
                r = new Rectangle(cmbOperation.Left, chkNegY.Top - 5, cmbOperation.Width, chkNegY.Bottom - chkNegY.Top + 9);
                return;
            }
            else
                r = new Rectangle(cmbOperation.Left, chkNegY.Top - 5, cmbOperation.Width, chkNegX4.Bottom - chkNegY.Top + 9);

            using (Pen p = new Pen(cmbOperation.BorderColor))
                e.Graphics.DrawRectangle(p, r);
        }

        /// <summary>
        /// Writes the dialog's choices back to the block when OK is clicked.
        /// </summary>
        void btnOK_Click(object sender, System.EventArgs e)
        {
            if (m_block is MoveBitBlockWce || m_block is NotBitBlockWce)
            {
                // Move and NOT blocks are fixed at a single input, and their gate type is left as
                // it was.
                m_block.NInputs = 1;
            }
            else
            {
                // Input count and negations are saved before the gate type; both casts expect an
                // item to be selected in each box.
                SaveInputs();
                m_block.GateType = (LogicGateBlockWce.GateTypes)cmbOperation.SelectedItem;

            }

            // Applies to every block kind, because the output box stays visible in all three
            // layouts.
            m_block.OutputType = (LogicGateBlockWce.OutputTypes)cmbOutput.SelectedItem;

            // For move and NOT blocks the checkbox was forced by the constructor, so the shape
            // written here is fixed by block type.
            m_block.GetPin("Y").Shape = chkNegY.Checked ? Pin.PinType.Out_Not : Pin.PinType.Out_Normal;

        }




    }
}
