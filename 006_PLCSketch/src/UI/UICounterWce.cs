/*
 * Edits a counter block in a dialog. The constructor lists the up, down and up/down counter types,
 * ticks the preset and reset boxes for shown pins, and locks any choice whose pins are wired. The
 * title follows the selected operation, a paint handler frames the two checkboxes, and OK writes
 * pin visibility and counter type back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.Designer;

namespace PLCSketch.UI {
    public class UICounterWce : UICodeBlockBase {
        #region .Ctors
        public UICounterWce() {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }
        #endregion
        /// <summary>
        /// Block being edited; only the second constructor assigns it, so the designer constructor
        /// leaves it null.
        /// </summary>
        private CounterBlockWce m_block;
        public UICounterWce(CounterBlockWce block, FBDProgram program) 
            : base(block, program) {
			InitializeComponent();
			m_block =  block ;
            cmbOperation.AddItem(CounterBlockWce.CounterTypes.UP, App.Resources.GetString("BLOCK_COUNTERWCE_UP"));
            cmbOperation.AddItem(CounterBlockWce.CounterTypes.DOWN, App.Resources.GetString("BLOCK_COUNTERWCE_DOWN"));
            cmbOperation.AddItem(CounterBlockWce.CounterTypes.UPDOWN, App.Resources.GetString("BLOCK_COUNTERWCE_UPDOWN"));
            // A box is ticked when its pin is shown, and it is disabled while that pin is
            // connected, so a wired pin cannot be hidden.
            chk4.Checked = !m_block.GetPin("PR").Hide;
            chk5.Checked = !m_block.GetPin("RESET").Hide;
            chk4.Enabled = !m_block.GetPin("PR").Connected;
            chk5.Enabled = !m_block.GetPin("RESET").Connected;
            // The counter type can change only while neither UP nor DW is connected.
            cmbOperation.Enabled = !m_block.GetPin("UP").Connected && !m_block.GetPin("DW").Connected;
            // Run once directly so the title is set without a change event; subscribing before
            // SelectedItem is assigned lets that assignment update it too if it raises the event.
            this.cmbOperation_SelectIndexChanged(null, null);
            cmbOperation.SelectIndexChanged +=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbOperation_SelectIndexChanged);
            cmbOperation.SelectedItem = m_block.CounterType;
			this.Paint+=new PaintEventHandler(UICounter_Paint);
        }
        #region Dispose
        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if ( components != null )  {
                    components.Dispose() ;
                }
            }
            base.Dispose( disposing );
        }
        #endregion
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbOperation;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.Checker chk5;
        private RalroVio.Controls.Checker chk4;
        private System.ComponentModel.IContainer components;

        #region InitializeComponent
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UICounterWce));
            this.label2 = new System.Windows.Forms.Label();
            this.cmbOperation = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.chk5 = new RalroVio.Controls.Checker();
            this.chk4 = new RalroVio.Controls.Checker();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // panBottom
            // 
            resources.ApplyResources(this.panBottom, "panBottom");
            help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            // 
            // btnOK
            // 
            help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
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
            help.SetShowHelp(this.cmbOperation, ((bool)(resources.GetObject("cmbOperation.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
            this.chk5.Caption = "Utilizza pin di reset";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
            this.chk4.Caption = "Utilizza ingresso di preset";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbOperation);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.label2);
            help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UICounterWce";
            help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.cmbOperation, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        private void UICounter_Paint(object sender, PaintEventArgs e)
        {
            // Spans the operation box's width, from 5 pixels above chk4 to 4 below chk5: with
            // chk4.Top 100 and chk5.Bottom 140, y runs from 95 to 144.
            Rectangle r=new Rectangle(cmbOperation.Left, chk4.Top - 5, cmbOperation.Width, chk5.Bottom-chk4.Top+9);
            using (Pen p = new Pen(cmbOperation.BorderColor))
            {
                e.Graphics.DrawRectangle(p, r);
            }
        }
        private void btnOK_Click(object sender, System.EventArgs e) {
            m_block.GetPin("PR").Hide =!chk4.Checked;
            m_block.GetPin("RESET").Hide = !chk5.Checked;
            // The cast needs SelectedItem to hold a CounterTypes value, as added in the
            // constructor.
            m_block.CounterType = (CounterBlockWce.CounterTypes)cmbOperation.SelectedItem;
        }

        private void cmbOperation_SelectIndexChanged(object sender, System.EventArgs e)
        {
            this.Text =cmbOperation.SelectedText;
        }
    }
}
