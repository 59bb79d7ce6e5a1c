/*
 * Edits the type of an analog switch block in the same way as the 8- and 16-bit variant, but each
 * device-type entry offers seven types: 8-, 16- and 32-bit integers, signed and unsigned, plus
 * float. The constructor chooses the device-type entry from bit 0x1000 of the stored type. It then
 * calls the selection handler with a null sender so the type list is filled and the stored type is
 * selected. Switching device type later rebuilds the list and maps the chosen type into the other
 * set. OK writes the selection back to m_block.Type.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    #region UIAnalogSwitchWce
    public class UIAnalogSwitchWce : UICodeBlockBase
    {
        #region File

        /// <summary>
        /// Block under edit; assigned by the block-taking constructor and updated in btnOK_Click.
        /// </summary>
        private AnalogSwitchBlockWce m_block;

        private Label label4;
        /// <summary>
        /// Type list for the current device-type entry; cleared and repopulated whenever the device
        /// type changes.
        /// </summary>
        private RalroVio.Controls.SelectBox cmbType;
        private Label label2;
        /// <summary>
        /// Two entries keyed 0 and 1; the key picks the type set shown in cmbType.
        /// </summary>
        private RalroVio.Controls.SelectBox cmbDevType;
        private System.ComponentModel.IContainer components;

        #endregion

        #region Construction

        /// <summary>
        /// Creates the controls without binding a block or filling either list.
        /// </summary>
        public UIAnalogSwitchWce()
        {
            InitializeComponent();
        }

        public UIAnalogSwitchWce(AnalogSwitchBlockWce block, PLCSketch.FBDProgram program)
            : base(block, program)
        {
            m_block = block;

            // Has to come before the AddItem calls, since it constructs both SelectBox controls.
            InitializeComponent();

            this.cmbDevType.AddItem(0, App.Resources.GetString("STRING_ANALOHSWITCH_21"));
            this.cmbDevType.AddItem(1, App.Resources.GetString("STRING_ANALOHSWITCH_12"));

            // Bit 0x1000 set selects entry 0, clear selects entry 1, the same split the handler
            // uses when mapping types.
            if ((this.m_block.Type & (AnalogSwitchBlockWce.Types)0x1000) == (AnalogSwitchBlockWce.Types)0x1000)
            {
                this.cmbDevType.SelectedItem = 0;
            }
            else
            {
                this.cmbDevType.SelectedItem = 1;       
            }

            // Attached after the initial selection is made, then invoked directly with a null
            // sender so the type list is seeded from m_block.Type.
            this.cmbDevType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbDevType_SelectIndexChanged);
            this.cmbDevType_SelectIndexChanged(null, null);

            RalroVio.Controls.Pin pinA = m_block.GetPin("A");
            RalroVio.Controls.Pin pinB = m_block.GetPin("B");
            RalroVio.Controls.Pin pinC = m_block.GetPin("C");

            // Type and device type can only change while pins A, B and C are all unconnected.
            this.cmbType.Enabled = (!pinA.Connected && !pinB.Connected && !pinC.Connected);
            this.cmbDevType.Enabled = this.cmbType.Enabled;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the labels and lists, applies resource layout and help settings, and hooks the OK
        /// button to btnOK_Click.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIAnalogSwitch));
            this.label4 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbDevType = new RalroVio.Controls.SelectBox();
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbType
            // 
            this.cmbType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType.BackEndColor = System.Drawing.Color.White;
            this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType.DrawBorder = true;
            this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType, "cmbType");
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbDevType
            // 
            this.cmbDevType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDevType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDevType.BackEndColor = System.Drawing.Color.White;
            this.cmbDevType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbDevType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDevType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDevType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbDevType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbDevType.DrawBorder = true;
            this.cmbDevType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDevType, "cmbDevType");
            this.cmbDevType.MaxItems = 8;
            this.cmbDevType.Name = "cmbDevType";
            this.cmbDevType.Radius = 0;
            this.cmbDevType.SelectedIndex = -1;
            this.cmbDevType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbDevType, ((bool)(resources.GetObject("cmbDevType.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbDevType);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbType);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIAnalogSwitch";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbDevType, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// The selected key is a Types value, so the cast yields the type stored on the block.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.m_block.Type = (AnalogSwitchBlockWce.Types)this.cmbType.SelectedItem;
        }

        /// <summary>
        /// Repopulates cmbType for the chosen device type and keeps the previous choice by mapping
        /// it into the new set.
        /// </summary>
        private void cmbDevType_SelectIndexChanged(object sender, EventArgs e)
        {            	        	
            // Used only when a real selection change arrives while cmbType has no selection.
            AnalogSwitchBlockWce.Types sourceType = AnalogSwitchBlockWce.Types.SW_AB_C_16s;

            // Null sender comes from the constructor and means read the block's stored type;
            // otherwise the current list selection is carried over.
            if(sender != null)
            {
                if (this.cmbType.SelectedItem != null)
                {
                    sourceType = (AnalogSwitchBlockWce.Types)this.cmbType.SelectedItem;
                }
            }
            else
            {
                sourceType = m_block.Type;
            }

            if ((int)this.cmbDevType.SelectedItem == 0)
            {
                this.cmbType.Clear();
                this.cmbDevType.SelectedItem = 0;
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_8u, "Byte");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_8s, "Signed Byte");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_16u, "Unsigned Short");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_16s, "Short");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_32u, "Unsigned Long");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_32s, "Long");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_AB_C_F, "Float");

                // Types carrying bit 0x2000 are translated: & 0x0FFE clears bit 0 and everything
                // above bit 11, then | 0x1000 adds bit 12, so 0x2005 gives 0x0004 | 0x1000 =
                // 0x1004.
                if ((sourceType & (AnalogSwitchBlockWce.Types)0x2000) == (AnalogSwitchBlockWce.Types)0x2000)
                {
                    this.cmbType.SelectedItem = (sourceType & (AnalogSwitchBlockWce.Types)0x0FFE) | (AnalogSwitchBlockWce.Types)0x1000;
                }
                else
                {
                    this.cmbType.SelectedItem = sourceType;
                }
            }
            else
            {
                this.cmbType.Clear();
                this.cmbDevType.SelectedItem = 1;
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_8u, "Byte");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_8s, "Signed Byte");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_16u, "Unsigned Short");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_16s, "Short");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_32u, "Unsigned Long");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_32s, "Long");
                this.cmbType.AddItem(AnalogSwitchBlockWce.Types.SW_A_BC_F, "Float");

                // Types carrying bit 0x1000 are translated the other way: after the same mask, |
                // 0x2001 sets bit 13 and bit 0, so 0x1004 gives 0x0004 | 0x2001 = 0x2005.
                if ((sourceType & (AnalogSwitchBlockWce.Types)0x1000) == (AnalogSwitchBlockWce.Types)0x1000)
                {
                    this.cmbType.SelectedItem = (sourceType & (AnalogSwitchBlockWce.Types)0x0FFE) | (AnalogSwitchBlockWce.Types)0x2001;
                }
                else
                {
                    this.cmbType.SelectedItem = sourceType;
                }
            }
            
        }
    }
    #endregion
}
