/*
 * Provides property editors for two slicer blocks: UISlicerC edits a SlicerBlockc and UISlicerSA
 * edits a SlicerBlockSA. Each editor lets the user choose an input type, a bit or byte output, and
 * an index N. The constructor loads the block's values into the lists, builds the N list with
 * FillN, restores the saved N and runs the change handler once. The handler, shared by the input
 * and output lists, rebuilds N, locks lists whose pins are connected, and forces bit output when
 * the input's TypeLen is 1. Nothing reaches the block until btnOK_Click copies the three
 * selections back.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Media;

using RalroVio.Controls;


namespace PLCSketch.UI
{
    /// <summary>
    /// ByteToBit Block klası
    /// </summary>
    public class UISlicerC : UICodeBlockBase
    {
        /// <summary>
        /// The block being edited. It is read when the editor opens and written only by
        /// btnOK_Click.
        /// </summary>
        SlicerBlockc m_block;
        private System.Windows.Forms.Label label4;
        private SelectBox cmbIn;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Holds byte items 0 to n-1, rebuilt by FillN whenever the input type or output mode
        /// changes.
        /// </summary>
        private SelectBox cmbN;
        private System.Windows.Forms.Label label3;
        private SelectBox cmbOut;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Constructor
        /// </summary>
        public UISlicerC()
        {
            // Only builds the controls. m_block stays null, no list is filled and no change
            // handler is attached.
            InitializeComponent();
        }


        public UISlicerC(SlicerBlockc block, FBDProgram program)
            : base(block,program)
        {
            m_block = block;
            InitializeComponent();

            // Only the four unsigned bit-string types are offered here. The N range for each comes
            // from Pin.TypeLen.
            cmbIn.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbIn.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbIn.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbIn.AddItem(Pin.Types.LWORD, Pin.TypeStrings[(int)Pin.Types.LWORD]);
            cmbIn.SelectedItem = m_block.InputType;

            cmbOut.AddItem(true, "Bit(Bool)");
            cmbOut.AddItem(false, "Byte");
            cmbOut.SelectedItem = m_block.BoolOutput;
            // FillN must run after both cmbIn and cmbOut have a selection, because it unboxes both
            // and would throw on a null item.
            FillN();
            try
            {
                // The stored NByteBit may lie outside the freshly built range, so any failure
                // falls back to the first entry, index 0.
                cmbN.SelectedItem = m_block.NByteBit;
            }
            catch
            {
                cmbN.SelectedIndex = 0;
            }

            // Both lists share one handler. It is attached only after the initial values are set,
            // then called once directly with null arguments to apply pin locking and the
            // one-length rule.
            cmbOut.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbOut_SelectIndexChanged);
            cmbIn.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbOut_SelectIndexChanged);

            cmbOut_SelectIndexChanged(null, null);

        }

        void cmbOut_SelectIndexChanged(object sender, EventArgs e)
        {

            // The current N is saved before FillN clears cmbN, so the user's choice can be
            // restored afterwards.
            byte n = 0;
            if (cmbN.SelectedItem != null)
            {
                n = (byte)cmbN.SelectedItem;
            }
            FillN();

            Pin pinIn = m_block.GetPin("X"),
                pinOut = m_block.GetPin("Y");



            // A connected pin fixes that side's type, so its list is disabled until the pin is
            // disconnected.
            cmbIn.Enabled = !pinIn.Connected;
            cmbOut.Enabled = !pinOut.Connected;

            // With an input of TypeLen 1, byte output has only index 0, so output is forced to bit
            // and locked.
            if (Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem] == 1)
            {
                cmbOut.SelectedItem = true;
                cmbOut.Enabled = false;
            }

            try
            {
                // Restoring the saved N fails when the range shrank, e.g. N 12 after switching
                // from bit to byte output. The selection then resets to index 0.
                cmbN.SelectedItem = n;
            }
            catch
            {
                /// yapamadı 
                cmbN.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Counts items from the input's TypeLen, times 8 in bit mode. Example: TypeLen 2 gives
        /// choices 0 to 15 for bit output and 0 to 1 for byte output.
        /// </summary>
        void FillN()
        {
            int n=0;
            if ((bool)cmbOut.SelectedItem)
            {
                n = Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem]*8;
            }
            else
            {
                n = Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem];
            }
            cmbN.Clear();
            for (byte i = 0; i < n; i++)
            {
                cmbN.AddItem(i, i.ToString());
            }
        }

        /// <summary>
        /// Clean resources
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Releases the designer container when disposing is true, then lets the base class
            // dispose its own controls.
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// This method is required for Windows Forms Designer support.
        /// Do not change the method contents inside the source code editor.
        /// The Forms Designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISlicerSA));
            this.label4 = new System.Windows.Forms.Label();
            this.cmbIn = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbN = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbOut = new RalroVio.Controls.SelectBox();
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbIn
            // 
            this.cmbIn.BackBorderColor = System.Drawing.Color.Black;
            this.cmbIn.BackColor = System.Drawing.SystemColors.Window;
            this.cmbIn.BackEndColor = System.Drawing.Color.White;
            this.cmbIn.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbIn.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIn.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIn.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbIn.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbIn.DrawBorder = true;
            this.cmbIn.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbIn, "cmbIn");
            this.cmbIn.MaxItems = 8;
            this.cmbIn.Name = "cmbIn";
            this.cmbIn.Radius = 0;
            this.cmbIn.SelectedIndex = -1;
            this.cmbIn.SelectedItem = null;
            this.help.SetShowHelp(this.cmbIn, ((bool)(resources.GetObject("cmbIn.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbN
            // 
            this.cmbN.BackBorderColor = System.Drawing.Color.Black;
            this.cmbN.BackColor = System.Drawing.SystemColors.Window;
            this.cmbN.BackEndColor = System.Drawing.Color.White;
            this.cmbN.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbN.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbN.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbN.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbN.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbN.DrawBorder = true;
            this.cmbN.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbN, "cmbN");
            this.cmbN.MaxItems = 8;
            this.cmbN.Name = "cmbN";
            this.cmbN.Radius = 0;
            this.cmbN.SelectedIndex = -1;
            this.cmbN.SelectedItem = null;
            this.help.SetShowHelp(this.cmbN, ((bool)(resources.GetObject("cmbN.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbOut
            // 
            this.cmbOut.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOut.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOut.BackEndColor = System.Drawing.Color.White;
            this.cmbOut.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOut.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOut.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOut.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOut.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOut.DrawBorder = true;
            this.cmbOut.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOut, "cmbOut");
            this.cmbOut.MaxItems = 8;
            this.cmbOut.Name = "cmbOut";
            this.cmbOut.Radius = 0;
            this.cmbOut.SelectedIndex = -1;
            this.cmbOut.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOut, ((bool)(resources.GetObject("cmbOut.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbOut);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbN);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbIn);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UISlicerSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbIn, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbN, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbOut, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// OK button handler
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            /// blok parametreleri set edildi
            m_block.BoolOutput = (bool)cmbOut.SelectedItem;
            // The N index is stored as a byte. Its meaning follows the BoolOutput value set just
            // above, either a bit or a byte position.
            m_block.NByteBit = (byte)cmbN.SelectedItem;
            m_block.InputType = (Pin.Types)cmbIn.SelectedItem;
        }
    }

    /// <summary>
    /// ByteToBit Block klası
    /// </summary>
    public class UISlicerSA : UICodeBlockBase
    {
        /// <summary>
        /// The block being edited. It is read by the constructor and written only when OK is
        /// clicked.
        /// </summary>
        SlicerBlockSA m_block;
        private System.Windows.Forms.Label label4;
        private SelectBox cmbIn;
        private System.Windows.Forms.Label label2;
        private SelectBox cmbN;
        private System.Windows.Forms.Label label3;
        private SelectBox cmbOut;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Constructor
        /// </summary>
        public UISlicerSA()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Works like UISlicerC's constructor, but offers signed and unsigned integer input types
        /// as well.
        /// </summary>
        public UISlicerSA(SlicerBlockSA block, FBDProgram program)
            : base(block,program)
        {
            m_block = block;
            InitializeComponent();

            cmbIn.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbIn.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbIn.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbIn.AddItem(Pin.Types.LWORD, Pin.TypeStrings[(int)Pin.Types.LWORD]);
            // INT, UINT, DINT and UDINT are accepted here in addition to the four bit-string
            // types. Their N ranges also come from Pin.TypeLen.
            cmbIn.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbIn.AddItem(Pin.Types.UINT, Pin.TypeStrings[(int)Pin.Types.UINT]);
            cmbIn.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbIn.AddItem(Pin.Types.UDINT, Pin.TypeStrings[(int)Pin.Types.UDINT]);
            cmbIn.SelectedItem = m_block.InputType;

            cmbOut.AddItem(true, "Bit(Bool)");
            cmbOut.AddItem(false, "Byte");
            cmbOut.SelectedItem = m_block.BoolOutput;
            FillN();
            try
            {
                cmbN.SelectedItem = m_block.NByteBit;
            }
            catch
            {
                cmbN.SelectedIndex = 0;
            }
            cmbOut.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbOut_SelectIndexChanged);
            cmbIn.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbOut_SelectIndexChanged);
            // Applies pin locking and the one-length rule once the initial values are in place.
            cmbOut_SelectIndexChanged(null, null);
        }

        void cmbOut_SelectIndexChanged(object sender, EventArgs e)
        {

            // Keeps the previous N across the FillN rebuild below.
            byte n = 0;
            if (cmbN.SelectedItem != null)
            {
                n = (byte)cmbN.SelectedItem;
            }

            FillN();

            Pin pinIn = m_block.GetPin("X"),
                pinOut = m_block.GetPin("Y");



            cmbIn.Enabled = !pinIn.Connected;
            cmbOut.Enabled = !pinOut.Connected;

            // An input of TypeLen 1 leaves only bit output meaningful, so the output list is
            // forced to bit and disabled.
            if (Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem] == 1)
            {
                cmbOut.SelectedItem = true;
                cmbOut.Enabled = false;
            }
            
            try
            {
                // Reselects the previous N. If it no longer fits the rebuilt list, the selection
                // falls back to index 0.
                cmbN.SelectedItem = n;
            }
            catch
            {
                /// yapamadı 
                cmbN.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Rebuilds cmbN from Pin.TypeLen of the chosen input. The count is multiplied by 8 when
        /// bit output is selected.
        /// </summary>
        void FillN()
        {
            int n=0;
            if ((bool)cmbOut.SelectedItem)
            {
                n = Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem]*8;
            }
            else
            {
                n = Pin.TypeLen[(int)(Pin.Types)cmbIn.SelectedItem];
            }
            cmbN.Clear();
            for (byte i = 0; i < n; i++)
            {
                cmbN.AddItem(i, i.ToString());
            }
        }

        /// <summary>
        /// Clean resources
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// This method is required for Windows Forms Designer support.
        /// Do not change the method contents inside the source code editor.
        /// The Forms Designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISlicerSA));
            this.label4 = new System.Windows.Forms.Label();
            this.cmbIn = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbN = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbOut = new RalroVio.Controls.SelectBox();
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbIn
            // 
            this.cmbIn.BackBorderColor = System.Drawing.Color.Black;
            this.cmbIn.BackColor = System.Drawing.SystemColors.Window;
            this.cmbIn.BackEndColor = System.Drawing.Color.White;
            this.cmbIn.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbIn.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIn.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIn.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbIn.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbIn.DrawBorder = true;
            this.cmbIn.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbIn, "cmbIn");
            this.cmbIn.MaxItems = 8;
            this.cmbIn.Name = "cmbIn";
            this.cmbIn.Radius = 0;
            this.cmbIn.SelectedIndex = -1;
            this.cmbIn.SelectedItem = null;
            this.help.SetShowHelp(this.cmbIn, ((bool)(resources.GetObject("cmbIn.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbN
            // 
            this.cmbN.BackBorderColor = System.Drawing.Color.Black;
            this.cmbN.BackColor = System.Drawing.SystemColors.Window;
            this.cmbN.BackEndColor = System.Drawing.Color.White;
            this.cmbN.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbN.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbN.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbN.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbN.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbN.DrawBorder = true;
            this.cmbN.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbN, "cmbN");
            this.cmbN.MaxItems = 8;
            this.cmbN.Name = "cmbN";
            this.cmbN.Radius = 0;
            this.cmbN.SelectedIndex = -1;
            this.cmbN.SelectedItem = null;
            this.help.SetShowHelp(this.cmbN, ((bool)(resources.GetObject("cmbN.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbOut
            // 
            this.cmbOut.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOut.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOut.BackEndColor = System.Drawing.Color.White;
            this.cmbOut.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOut.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOut.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOut.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOut.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOut.DrawBorder = true;
            this.cmbOut.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOut, "cmbOut");
            this.cmbOut.MaxItems = 8;
            this.cmbOut.Name = "cmbOut";
            this.cmbOut.Radius = 0;
            this.cmbOut.SelectedIndex = -1;
            this.cmbOut.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOut, ((bool)(resources.GetObject("cmbOut.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbOut);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbN);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbIn);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UISlicerSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbIn, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbN, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbOut, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// OK button handler
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            /// blok parametreleri set edildi
            m_block.BoolOutput = (bool)cmbOut.SelectedItem;
            // Written alongside BoolOutput and InputType, so the three block settings change
            // together only on OK.
            m_block.NByteBit = (byte)cmbN.SelectedItem;
            m_block.InputType = (Pin.Types)cmbIn.SelectedItem;
        }
    }
}
