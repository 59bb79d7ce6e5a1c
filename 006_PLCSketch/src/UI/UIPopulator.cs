/*
 * Edit panel for a PopulatorBlock that lets the user pick one of the project's structure types.
 * The constructor fills the selection box with a "no structure" entry plus every type of at most
 * 16 atoms, and preselects the type already on the block's Y or X pin. Clicking OK passes the
 * chosen type, or null, to the block's UpdateStructure. The box is disabled while any pin is
 * connected.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using RalroVio.Controls;

#endregion

namespace PLCSketch.UI
{
    public class UIPopulator : UICodeBlockBase
    {
        #region Members

        PopulatorBlock m_block;

        private RalroVio.Controls.SelectBox cmbStructures;
        private Label lblStructure;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Constructors

        public UIPopulator()
        {
            InitializeComponent();
        }

        public UIPopulator(PopulatorBlock block, FBDProgram program)
            : base(block, program)
        {
            // Controls must exist before the selection box can be filled below.
            InitializeComponent();
            
            m_block = block;

            
            // Index 0 holds a null item, which btnOK_Click reads as no structure.
            cmbStructures.AddItem(null,App.Resources.GetString("STRING_NOSTRUCTURE"));
            cmbStructures.SelectedIndex = 0;
            
            // i stays 0 unless a listed type matches the pin's structure name; if several names
            // match, the last one wins.
            int i = 0;
            foreach (StructType st in App.CurrentProject.Structures)
            {
                //Maximo 16 atomos por estructura
                if (st.Atoms.Count <= 16)
                {
                    // Types with more than 16 atoms are never listed, so a pin holding one shows
                    // as index 0.
                    cmbStructures.AddItem(st, st.Name);
                    if (m_block is CreateStructureBlock && m_block.GetPin("Y").StructureName == st.Name)
                    {
                        // Count - 1 is the item just added; the first listed type lands at index
                        // 1.
                        i = cmbStructures.Count - 1;
                    }
                    if (m_block is SplitStructureBlock && m_block.GetPin("X").StructureName == st.Name)
                    {
                        i = cmbStructures.Count - 1;
                    }
                }

            }

            cmbStructures.SelectedIndex = i;

            // One connected pin is enough to lock the choice.
            foreach (Pin pin in m_block.Pins)
            {
                if(pin.Connected)
                {
                    cmbStructures.Enabled = false;
                    break;
                }
            }

        }

        #endregion

        #region Form

        #region Dispose, Initialization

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPopulator));
            this.cmbStructures = new RalroVio.Controls.SelectBox();
            this.lblStructure = new System.Windows.Forms.Label();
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
            // cmbStructures
            // 
            this.cmbStructures.BackBorderColor = System.Drawing.Color.Black;
            this.cmbStructures.BackColor = System.Drawing.SystemColors.Window;
            this.cmbStructures.BackEndColor = System.Drawing.Color.White;
            this.cmbStructures.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbStructures.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructures.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructures.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbStructures.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbStructures.DrawBorder = true;
            this.cmbStructures.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbStructures, "cmbStructures");
            this.cmbStructures.MaxItems = 8;
            this.cmbStructures.Name = "cmbStructures";
            this.cmbStructures.Radius = 0;
            this.cmbStructures.SelectedIndex = -1;
            this.cmbStructures.SelectedItem = null;
            this.help.SetShowHelp(this.cmbStructures, ((bool)(resources.GetObject("cmbStructures.ShowHelp"))));
            // 
            // lblStructure
            // 
            resources.ApplyResources(this.lblStructure, "lblStructure");
            this.lblStructure.Name = "lblStructure";
            this.help.SetShowHelp(this.lblStructure, ((bool)(resources.GetObject("lblStructure.ShowHelp"))));
            // 
            // UIPopulator
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.cmbStructures);
            this.Controls.Add(this.lblStructure);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIPopulator";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.lblStructure, 0);
            this.Controls.SetChildIndex(this.cmbStructures, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #endregion

        private void btnOK_Click(object sender, EventArgs e)
        {
            StructType st = null;

            // Index 0 or -1 leaves st null, so the block receives no structure.
            if (cmbStructures.SelectedIndex > 0)
            {
                st = (StructType)cmbStructures.SelectedItem; 
            }

            m_block.UpdateStructure(true,st);
        }


    }
}
