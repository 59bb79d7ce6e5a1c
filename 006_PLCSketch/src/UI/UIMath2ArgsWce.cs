/*
 * Lets the user pick the operand and result type of a two-input arithmetic, bitwise, min/max,
 * average or modulo block. The data constructor tests the block's runtime class against eight
 * block kinds in turn and fills cmbType with that kind's Math2ArgsBlockWce.Types values and
 * labels. It also sets the dialog title from a resource string. The choice is locked whenever any
 * of pins A, B or Y is connected, and the block's current type is preselected. btnOK_Click, wired
 * in InitializeComponent, copies the selected type back into the block.
 */
namespace PLCSketch.UI
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Data;
    using System.Text;
    using System.Windows.Forms;
    using PLCSketch.Resources;
    using RalroVio;
    using RalroVio.Controls;

    /// <summary>
    /// Description of UIMath2ArgsWce.
    /// </summary>
    public class UIMath2ArgsWce : UICodeBlockBase
    {
        /// <summary>
        /// Only the data constructor assigns this; the parameterless constructor leaves it null.
        /// </summary>
        private Math2ArgsBlockWce m_block = null;

        private System.Windows.Forms.Label label4;
        /// <summary>
        /// Its keys are Math2ArgsBlockWce.Types values, so SelectedItem is read and written as that
        /// enum.
        /// </summary>
        private SelectBox cmbType;
        /// <summary>
        /// Designer variable used to keep track of non-visual components.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// This constructor binds no block and lists no types.
        /// </summary>
        public UIMath2ArgsWce()
        {
            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            InitializeComponent();
        }

        public UIMath2ArgsWce(Math2ArgsBlockWce block, FBDProgram program)
            : base(block, program)
        {
            // It is assigned before InitializeComponent, which does not read m_block, so the order
            // of these two steps has no effect.
            m_block = block;

            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            this.InitializeComponent();

            // The checks run in order and the first matching class wins. If the block matches none
            // of them, cmbType stays empty and the title keeps its resource value.
            if (block is AddBlockWce)
            {
                // Labels are fixed English text, while the title comes from the resource table.
                // Each label names the two operand types and the result type.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_8ux8u_8u, "Byte + Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_8sx8s_8s, "SByte + SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_16ux16u_16u, "UShort + UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_16sx16s_16s, "Short + Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_32ux32u_32u, "ULong + ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_32sx32s_32s, "Long + Long -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.ADD_FxF_F, "Float + Float -> Float");
                this.Text = App.Resources.GetString("STRING_ADD");
            }
            else if (block is SubBlockWce)
            {
                // Subtraction offers the same seven types as addition: 8, 16 and 32 bits, each
                // signed and unsigned, plus float.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_8ux8u_8u, "Byte - Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_8sx8s_8s, "SByte - SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_16ux16u_16u, "UShort - UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_16sx16s_16s, "Short - Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_32ux32u_32u, "ULong - ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_32sx32s_32s, "Long - Long -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.SUB_FxF_F, "Float - Float -> Float");
                this.Text = App.Resources.GetString("STRING_SUB");
            }
            else if (block is MulBlockWce)
            {
                // Multiplication offers five types, with no 32-bit integer entries.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MUL_8ux8u_8u, "Byte x Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MUL_8sx8s_8s, "SByte x SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MUL_16ux16u_16u, "UShort x UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MUL_16sx16s_16s, "Short x Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MUL_FxF_F, "Float x Float -> Float");
                this.Text = App.Resources.GetString("STRING_MUL");
            }
            else if (block is DivBlockWce)
            {
                // Division lists all seven types, the same set as addition and subtraction.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_8ux8u_8u, "Byte / Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_8sx8s_8s, "SByte / SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_16ux16u_16u, "UShort / UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_16sx16s_16s, "Short / Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_32ux32u_32u, "ULong / ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_32sx32s_32s, "Long / Long -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.DIV_FxF_F, "Float / Float -> Float");
                this.Text = App.Resources.GetString("STRING_DIV");
            }
            else if (block is OPLBlockWce)
            {
                // Bitwise operations have no float variant. The list goes width by width, with
                // AND, OR and XOR each given unsigned then signed, for 18 entries. The 8-bit
                // labels spell out the operator, and the wider ones use &, | and ^.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_8ux8u_8u, "Byte AND Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_8sx8s_8s, "SByte AND SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_8ux8u_8u, "Byte OR Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_8sx8s_8s, "SByte OR SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_8ux8u_8u, "Byte XOR Byte -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_8sx8s_8s, "SByte XOR SByte -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_16ux16u_16u, "UShort & UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_16sx16s_16s, "Short & Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_16ux16u_16u, "UShort | UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_16sx16s_16s, "Short | Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_16ux16u_16u, "UShort ^ UShort -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_16sx16s_16s, "Short ^ Short -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_32ux32u_32u, "ULong & ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AND_32sx32s_32s, "Long & Long -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_32ux32u_32u, "ULong | ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.OR_32sx32s_32s, "Long | Long -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_32ux32u_32u, "ULong ^ ULong -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.XOR_32sx32s_32s, "Long ^ Long -> Long");
                this.Text = App.Resources.GetString("STRING_OPL");
            }
            else if (block is MinMaxBlockWce)
            {
                // Min and max share one block kind: seven MIN entries are followed by seven MAX
                // entries, so the chosen key also selects min or max.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_8ux8u_8u, "Min(Byte,Byte) -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_8sx8s_8s, "Min(SByte,SByte) -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_16ux16u_16u, "Min(UShort,UShort) -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_16sx16s_16s, "Min(Short,Short) -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_32ux32u_32u, "Min(ULong,ULong) -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_32sx32s_32s, "Min(Long,Long) -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MIN_FxF_F, "Min(Float,Float) -> Float");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_8ux8u_8u, "Max(Byte,Byte) -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_8sx8s_8s, "Max(SByte,SByte) -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_16ux16u_16u, "Max(UShort,UShort) -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_16sx16s_16s, "Max(Short,Short) -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_32ux32u_32u, "Max(ULong,ULong) -> ULong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_32sx32s_32s, "Max(Long,Long) -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MAX_FxF_F, "Max(Float,Float) -> Float");
                this.Text = App.Resources.GetString("STRING_MINMAX");
            }
            else if (block is AVGBlockWce)
            {
                // Average offers the same seven types as addition.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_8ux8u_8u, "Avg(Byte,Byte) -> Byte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_8sx8s_8s, "Avg(SByte,SByte) -> SByte");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_16ux16u_16u, "Avg(UShort,UShort) -> UShort");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_16sx16s_16s, "Avg(Short,Short) -> Short");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_32ux32u_32u, "Avg(Ulong,Ulong) -> Ulong");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_32sx32s_32s, "Avg(Long,Long) -> Long");
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.AVG_FxF_F, "Avg(Float,Float) -> Float");
                this.Text = App.Resources.GetString("STRING_AVG");
            }
            else if (block is ModuleBlockWce)
            {
                // Modulo has a single option, unsigned 16-bit, so the list holds one entry.
                this.cmbType.AddItem(Math2ArgsBlockWce.Types.MODULE_16u_16u, "Mod(UShort,UShort) -> UShort");
                this.Text = App.Resources.GetString("STRING_MODULE");
            }

            // The three pins are looked up by name so their connection state can be tested.
            RalroVio.Controls.Pin pinA = m_block.GetPin("A");
            RalroVio.Controls.Pin pinB = m_block.GetPin("B");
            RalroVio.Controls.Pin pinY = m_block.GetPin("Y");
            // The type can be changed only while no pin is wired. For example, with A connected
            // and B and Y free, the expression is false and the list is disabled.
            this.cmbType.Enabled = !pinA.Connected && !pinB.Connected && !pinY.Connected;
            // Selection comes after the items are added so the current type can match a key. It
            // runs even when the list is disabled, so the present type is still shown.
            this.cmbType.SelectedItem = m_block.Type;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are disposed only on explicit disposal; the base class then
            // releases its own resources.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Forms Designer generated code
        /// <summary>
        /// This method is required for Windows Forms designer support.
        /// Do not change the method contents inside the source code editor. The Forms designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMath2ArgsWce));
            this.label4 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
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
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbType
            // 
            resources.ApplyResources(this.cmbType, "cmbType");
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
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
            // 
            // UIMath2ArgsWce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbType);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIMath2ArgsWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.ResumeLayout(false);

        }
        #endregion

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // The selected key is unboxed straight to the enum, so a null SelectedItem makes the
            // cast throw. While the list is disabled, this writes back the preselected type
            // unchanged.
            m_block.Type = (Math2ArgsBlockWce.Types)cmbType.SelectedItem;
        }
    }
}
