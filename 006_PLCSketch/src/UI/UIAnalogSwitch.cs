/*
 * Edits the data type of an AnalogSwitchBlock in a dialog built on UICodeBlockBase. The
 * constructor fills the device-kind box and then calls its change handler directly to build the
 * type list from the block's stored type. After that, each change of device kind rebuilds the type
 * list and carries the chosen data width across to the other kind. OK writes the selected type
 * back to the block.
 */
using System;
using System.ComponentModel;
using System.Text;

namespace PLCSketch.UI
{
    public class UIAnalogSwitch : UICodeBlockBase
    {
        /// <summary>
        /// These bit masks split a Types value into a device-kind part (0x1000 or 0x2000) and a
        /// data-type part (0x0FFE). The handler below uses them to convert a type between the two
        /// device kinds.
        /// </summary>
        private const AnalogSwitchBlock.Types SwitchDevice = (AnalogSwitchBlock.Types)0x1000;
        private const AnalogSwitchBlock.Types TankDevice = (AnalogSwitchBlock.Types)0x2000;
        private const AnalogSwitchBlock.Types TankDeviceSelection = (AnalogSwitchBlock.Types)0x2001;
        private const AnalogSwitchBlock.Types DataTypeMask = (AnalogSwitchBlock.Types)0x0FFE;

        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.SelectBox cmbType;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbDevType;
        private System.ComponentModel.IContainer components = null;

        AnalogSwitchBlock m_block;

        public UIAnalogSwitch() : base()
        {
            InitializeComponent();
        }

        public UIAnalogSwitch(AnalogSwitchBlock block, FBDProgram program
                             ) : base(block, program)
        {
            m_block = block;

            InitializeComponent();

            cmbDevType.AddItem(0, App.Resources.GetString("STRING_ANALOHSWITCH_21"));
            cmbDevType.AddItem(1, App.Resources.GetString("STRING_ANALOHSWITCH_12"));

            // Item 0 is chosen when all SwitchDevice bits are set in the stored type; any other
            // type selects item 1.
            if ((m_block.Type & SwitchDevice) == SwitchDevice)
                cmbDevType.SelectedItem = 0;
            else
                cmbDevType.SelectedItem = 1;

            cmbDevType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbDevType_SelectIndexChanged);

            // A null sender tells the handler to take its starting type from m_block instead of
            // from cmbType.
            cmbDevType_SelectIndexChanged(null, null);

            RalroVio.Controls.Pin pA = m_block.GetPin("A");
            RalroVio.Controls.Pin pB = m_block.GetPin("B");
            RalroVio.Controls.Pin pC = m_block.GetPin("C");

            // Once pin A, B or C is connected, both boxes are disabled, so the block's type cannot
            // be changed from this dialog.
            cmbType.Enabled = !(pA.Connected || pB.Connected || pC.Connected);
            cmbDevType.Enabled = cmbType.Enabled;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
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
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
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

        private void btnOK_Click(object sender, EventArgs e)
        {
            // SelectedItem holds the enum value that was passed to AddItem, so the cast gives back
            // a Types value.
            m_block.Type = (AnalogSwitchBlock.Types)cmbType.SelectedItem;
        }

        private void cmbDevType_SelectIndexChanged(object sender, EventArgs e)
        {
            // This default is kept only when the user changed the device kind before any type was
            // selected.
            AnalogSwitchBlock.Types sourceType = AnalogSwitchBlock.Types.SW_AB_C_16s;

            if (sender != null)
            {
                if (cmbType.SelectedItem != null)
                    sourceType = (AnalogSwitchBlock.Types)cmbType.SelectedItem;
            }
            else
            {
                sourceType = m_block.Type;
            }

            // Both branches clear and refill cmbType, so its old selection is lost. That is why
            // sourceType is read first.
            if ((int)cmbDevType.SelectedItem == 0)
            {
                cmbType.Clear();
                cmbDevType.SelectedItem = 0;
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_8u, "Byte");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_8s, "Signed Byte");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_16u, "Unsigned Short");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_16s, "Short");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_24u, "Unsigned Int");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_24s, "Int");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_32u, "Unsigned Long");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_AB_C_32s, "Long");
                
                // A tank-kind type keeps its data-type bits and gets the switch-kind bits. For
                // example, 0x2005 becomes (0x2005 & 0x0FFE) | 0x1000 = 0x1004.
                if ((sourceType & TankDevice) == TankDevice)
                    cmbType.SelectedItem = ((sourceType & DataTypeMask) |
                                            SwitchDevice);
                else
                    cmbType.SelectedItem = sourceType;
            }
            else
            {
                cmbType.Clear();
                cmbDevType.SelectedItem = 1;
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_8u, "Byte");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_8s, "Signed Byte");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_16u, "Unsigned Short");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_16s, "Short");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_24u, "Unsigned Int");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_24s, "Int");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_32u, "Unsigned Long");
                cmbType.AddItem(AnalogSwitchBlock.Types.SW_A_BC_32s, "Long");

                // The reverse conversion ORs in 0x2001. For example, 0x1004 becomes (0x1004 &
                // 0x0FFE) | 0x2001 = 0x2005, so switching back and forth keeps the same data
                // width.
                if ((sourceType & SwitchDevice) == SwitchDevice)
                    cmbType.SelectedItem = ((sourceType & DataTypeMask) |
                                            TankDeviceSelection);
                else
                    cmbType.SelectedItem = sourceType;
            }
        }
    }
}
