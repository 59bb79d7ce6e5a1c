/*
 * Edits a HistorianMC through a modal dialog. The constructor copies the object's values into the
 * controls, showing null coordinates as "-", and adds the tariff tab only when the object is a
 * HistorianMCEnergyCounter. Every coordinate button shares one handler, which opens
 * UIMCCoordinateProperties seeded with the current text and the task list, and writes the result
 * back only on OK. btnOk_Click copies the controls back into the same object, turning "-" into
 * null, while Cancel leaves the object untouched.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using RalroVio.Controls;
using SelriVo.Historian;
using PLCSketch.Resources;

namespace PLCSketch.UI
{
    /// <summary>
    /// Changes go straight into the HistorianMC the caller passed in, with no copy kept, and only
    /// when OK is pressed.
    /// </summary>
    public class UIMetacolumnProperties : Form
    {
        /// <summary>
        /// mc must not be null, because its members are read at once. tasks is not inspected here
        /// and is only handed on to the coordinate dialogs.
        /// </summary>
        public UIMetacolumnProperties(HistorianMC mc,List<HistorianTask> tasks)
        {
            InitializeComponent();

            // InitializeComponent sets both formula filters to None, so this override must come
            // after it. It limits the two formula boxes to expressions of the read value, e.g. "Me/100".
            txtVFormula.Filter =
                txtFFormula.Filter = ExTextBox.Filters.MATHEXPRESSION;

            m_mc = mc;
            m_task = tasks;

            // Clearing removes both designer pages so the tariff page can be added back only for
            // energy counters. Re-adding tlbGeneral first keeps it as the first tab.
            this.tlb.TabPages.Clear();
            this.tlb.TabPages.Add(tlbGeneral);
            
            this.txtDescription.Text = m_mc.Description;
            // "-" marks an unset coordinate, and btnOk_Click turns it back into null. A coordinate
            // whose text is exactly "-" would therefore also come back as null.
            this.txtV.Text = m_mc.VCoordinates!=null?mc.VCoordinates:"-";
            this.txtQ.Text = m_mc.QCoordinates!=null?mc.QCoordinates:"-";
            this.txtVUM.Text = m_mc.UM;
            this.txtVFormula.Text = m_mc.Formula;

            // The power checkbox stays hidden unless the energy-counter branch below shows it.
            this.chkPower.Visible = false;

            // Each entry uses the same string as key and label, so the SelectedItem read in
            // btnOk_Click is the format string itself, e.g. "0.00".
            cmbFormat.AddItem("0", "0");
            cmbFormat.AddItem("0.0", "0.0");
            cmbFormat.AddItem("0.00", "0.00");
            cmbFormat.AddItem("0.000", "0.000");
            cmbFormat.AddItem("0.0000", "0.0000");
            cmbFormat.AddItem("0.00000", "0.00000");

            cmbFormat.SelectedItem = m_mc.Format;

            // Both buttons share btnV_Click, which uses sender to decide which text box to seed
            // and update.
            this.btnV.Click+=new EventHandler(btnV_Click);
            this.btnQ.Click += new EventHandler(btnV_Click);

            if (m_mc is HistorianMCEnergyCounter)
            {
                HistorianMCEnergyCounter mcEnergy = (HistorianMCEnergyCounter)m_mc;

                // The tariff page is added after the general page, so it becomes the second tab.
                this.tlb.TabPages.Add(tlbTarif);

                this.txtF1.Text = mcEnergy.PriceCoordinatesF1 != null ? mcEnergy.PriceCoordinatesF1 : "-";
                this.txtF2.Text = mcEnergy.PriceCoordinatesF2 != null ? mcEnergy.PriceCoordinatesF2 : "-";
                this.txtF3.Text = mcEnergy.PriceCoordinatesF3 != null ? mcEnergy.PriceCoordinatesF3 : "-";
                this.txtFEU.Text = mcEnergy.PriceUM;
                this.txtFFormula.Text = mcEnergy.PriceFormula;

                this.chkPower.Visible = true;
                this.chkPower.Checked = mcEnergy.PowerCounter;

                this.btnF1.Click += new EventHandler(btnV_Click);
                this.btnF2.Click += new EventHandler(btnV_Click);
                this.btnF3.Click += new EventHandler(btnV_Click);

                cmbPriceFormat.AddItem("0", "0");
                cmbPriceFormat.AddItem("0.0", "0.0");
                cmbPriceFormat.AddItem("0.00", "0.00");
                cmbPriceFormat.AddItem("0.000", "0.000");
                cmbPriceFormat.AddItem("0.0000", "0.0000");
                cmbPriceFormat.AddItem("0.00000", "0.00000");

                cmbPriceFormat.SelectedItem = mcEnergy.PriceFormat;

                cmbTType.AddItem(HistorianMCEnergyCounter.PriceType.NORMAL, ResStrings.STRING_ENERGY_FNORMAL);
                cmbTType.AddItem(HistorianMCEnergyCounter.PriceType.ITA_3, ResStrings.STRING_ENERGY_FITA_3);

                cmbTType.SelectedItem = mcEnergy.PriceCalc;
                // SelectedItem is set before the handler is attached, so the handler is not run by
                // that assignment. The direct call on the next line applies the initial band
                // visibility instead.
                cmbTType.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(CmbTType_SelectIndexChanged);

                CmbTType_SelectIndexChanged(null, null);
            }
        }

        /// <summary>
        /// NORMAL hides the band 2 and band 3 rows, and ITA_3 shows them. Any other value leaves
        /// the current visibility as it is.
        /// </summary>
        private void CmbTType_SelectIndexChanged(object sender, EventArgs e)
        {
            if ((HistorianMCEnergyCounter.PriceType)cmbTType.SelectedItem == HistorianMCEnergyCounter.PriceType.NORMAL)
            {
                this.txtF2.Visible = false;
                this.txtF3.Visible = false;

                this.lblF2.Visible = false;
                this.lblF3.Visible = false;

                this.btnF2.Visible = false;
                this.btnF3.Visible = false;
            }
            else if ((HistorianMCEnergyCounter.PriceType)cmbTType.SelectedItem == HistorianMCEnergyCounter.PriceType.ITA_3)
            {
                this.txtF2.Visible = true;
                this.txtF3.Visible = true;

                this.lblF2.Visible = true;
                this.lblF3.Visible = true;

                this.btnF2.Visible = true;
                this.btnF3.Visible = true;
            }
        }

        /// <summary>
        /// Hidden band 2 and 3 fields are still saved, so switching to NORMAL keeps any F2/F3
        /// coordinates already set.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            m_mc.Description = this.txtDescription.Text;
            m_mc.VCoordinates = txtV.Text != "-" ? txtV.Text : null;
            m_mc.QCoordinates = txtQ.Text != "-" ? txtQ.Text : null;
            m_mc.UM = txtVUM.Text;
            m_mc.Formula = txtVFormula.Text;

            // If nothing is selected, the cast yields null and Format is set to null.
            m_mc.Format = (string)cmbFormat.SelectedItem;

            if (m_mc is HistorianMCEnergyCounter)
            {
                HistorianMCEnergyCounter mcEnergy = (HistorianMCEnergyCounter)m_mc;

                mcEnergy.PriceCoordinatesF1 = txtF1.Text != "-" ? txtF1.Text : null;
                mcEnergy.PriceCoordinatesF2 = txtF2.Text != "-" ? txtF2.Text : null;
                mcEnergy.PriceCoordinatesF3 = txtF3.Text != "-" ? txtF3.Text : null;
                mcEnergy.PriceUM = txtFEU.Text;
                mcEnergy.PriceFormula = txtFFormula.Text;

                mcEnergy.PowerCounter = chkPower.Checked;
                mcEnergy.PriceCalc = (HistorianMCEnergyCounter.PriceType)cmbTType.SelectedItem;
                mcEnergy.PriceFormat = (string)cmbPriceFormat.SelectedItem;
            }


            // Setting DialogResult on a modal form closes it and returns OK to the ShowDialog
            // caller.
            this.DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// The coordinate text boxes are read-only, so this handler is the only way to change them.
        /// For example, clicking btnQ while Q is unset opens the dialog with "-". If the user
        /// confirms, txtQ then receives dlg.Coordinate.
        /// </summary>
        private void btnV_Click(object sender, EventArgs e)
        {
            UIMCCoordinateProperties dlg = null;
            
            if(sender == btnV)
            {
            	dlg = new UIMCCoordinateProperties(txtV.Text, m_task );
            }

            if(sender == btnQ)
            {
            	dlg = new UIMCCoordinateProperties(txtQ.Text, m_task);
            }

            // The F buttons are wired only for energy counters, and this check matches that.
            if ( m_mc is HistorianMCEnergyCounter)
            {
                if (sender == btnF1)
                {
                    dlg = new UIMCCoordinateProperties(txtF1.Text, m_task);
                }

                if (sender == btnF2)
                {
                    dlg = new UIMCCoordinateProperties(txtF2.Text, m_task);
                }

                if (sender == btnF3)
                {
                    dlg = new UIMCCoordinateProperties(txtF3.Text, m_task);
                }
            }

            // dlg stays null when the sender matches no known button, and then nothing is shown.
            if (dlg != null)
            {
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // Only the text box belonging to the clicked button is updated. The values
                    // reach m_mc only when OK is pressed.
                    if (sender == btnV)
                        txtV.Text = dlg.Coordinate;
            
                    if (sender == btnQ)
                        txtQ.Text = dlg.Coordinate;

                    if (sender == btnF1)
                        txtF1.Text = dlg.Coordinate;

                    if (sender == btnF2)
                        txtF2.Text = dlg.Coordinate;

                    if (sender == btnF3)
                        txtF3.Text = dlg.Coordinate;
                }
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // components holds the two ImageLists created in InitializeComponent.
                if (components != null)
                {
                    components.Dispose();
                }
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMetacolumnProperties));
            this.btnOk = new System.Windows.Forms.Button();
            this.tlb = new System.Windows.Forms.TabControl();
            this.tlbGeneral = new System.Windows.Forms.TabPage();
            this.chkPower = new RalroVio.Controls.Checker();
            this.btnQ = new System.Windows.Forms.Button();
            this.btnV = new System.Windows.Forms.Button();
            this.label5 = new System.Windows.Forms.Label();
            this.txtQ = new RalroVio.Controls.ExTextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtVFormula = new RalroVio.Controls.ExTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtVUM = new RalroVio.Controls.ExTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtV = new RalroVio.Controls.ExTextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtDescription = new RalroVio.Controls.ExTextBox();
            this.tlbTarif = new System.Windows.Forms.TabPage();
            this.label11 = new System.Windows.Forms.Label();
            this.txtFFormula = new RalroVio.Controls.ExTextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.txtFEU = new RalroVio.Controls.ExTextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.cmbTType = new RalroVio.Controls.SelectBox();
            this.btnF3 = new System.Windows.Forms.Button();
            this.lblF3 = new System.Windows.Forms.Label();
            this.txtF3 = new RalroVio.Controls.ExTextBox();
            this.btnF2 = new System.Windows.Forms.Button();
            this.lblF2 = new System.Windows.Forms.Label();
            this.txtF2 = new RalroVio.Controls.ExTextBox();
            this.btnF1 = new System.Windows.Forms.Button();
            this.label6 = new System.Windows.Forms.Label();
            this.txtF1 = new RalroVio.Controls.ExTextBox();
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.imlChannels = new System.Windows.Forms.ImageList(this.components);
            this.btnCancel = new System.Windows.Forms.Button();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbFormat = new RalroVio.Controls.SelectBox();
            this.label8 = new System.Windows.Forms.Label();
            this.cmbPriceFormat = new RalroVio.Controls.SelectBox();
            this.tlb.SuspendLayout();
            this.tlbGeneral.SuspendLayout();
            this.tlbTarif.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(7, 295);
            this.btnOk.Margin = new System.Windows.Forms.Padding(2);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(71, 32);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // tlb
            // 
            this.tlb.Controls.Add(this.tlbGeneral);
            this.tlb.Controls.Add(this.tlbTarif);
            this.tlb.Location = new System.Drawing.Point(3, 4);
            this.tlb.Name = "tlb";
            this.tlb.SelectedIndex = 0;
            this.tlb.Size = new System.Drawing.Size(586, 286);
            this.tlb.TabIndex = 1;
            // 
            // tlbGeneral
            // 
            this.tlbGeneral.Controls.Add(this.label7);
            this.tlbGeneral.Controls.Add(this.cmbFormat);
            this.tlbGeneral.Controls.Add(this.chkPower);
            this.tlbGeneral.Controls.Add(this.btnQ);
            this.tlbGeneral.Controls.Add(this.btnV);
            this.tlbGeneral.Controls.Add(this.label5);
            this.tlbGeneral.Controls.Add(this.txtQ);
            this.tlbGeneral.Controls.Add(this.label4);
            this.tlbGeneral.Controls.Add(this.txtVFormula);
            this.tlbGeneral.Controls.Add(this.label3);
            this.tlbGeneral.Controls.Add(this.txtVUM);
            this.tlbGeneral.Controls.Add(this.label1);
            this.tlbGeneral.Controls.Add(this.txtV);
            this.tlbGeneral.Controls.Add(this.label2);
            this.tlbGeneral.Controls.Add(this.txtDescription);
            this.tlbGeneral.Location = new System.Drawing.Point(4, 22);
            this.tlbGeneral.Name = "tlbGeneral";
            this.tlbGeneral.Padding = new System.Windows.Forms.Padding(3);
            this.tlbGeneral.Size = new System.Drawing.Size(578, 260);
            this.tlbGeneral.TabIndex = 0;
            this.tlbGeneral.Text = "Generale";
            this.tlbGeneral.UseVisualStyleBackColor = true;
            // 
            // chkPower
            // 
            this.chkPower.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkPower.Caption = "Il contatore è una Potenza o un Flusso";
            this.chkPower.Checked = false;
            this.chkPower.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPower.ForeColor = System.Drawing.SystemColors.WindowText;
            this.chkPower.Location = new System.Drawing.Point(188, 108);
            this.chkPower.Name = "chkPower";
            this.chkPower.Size = new System.Drawing.Size(233, 20);
            this.chkPower.TabIndex = 112;
            this.chkPower.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // btnQ
            // 
            this.btnQ.Location = new System.Drawing.Point(512, 205);
            this.btnQ.Margin = new System.Windows.Forms.Padding(2);
            this.btnQ.Name = "btnQ";
            this.btnQ.Size = new System.Drawing.Size(44, 33);
            this.btnQ.TabIndex = 73;
            this.btnQ.Text = "...";
            this.btnQ.UseVisualStyleBackColor = true;
            // 
            // btnV
            // 
            this.btnV.Location = new System.Drawing.Point(512, 72);
            this.btnV.Margin = new System.Windows.Forms.Padding(2);
            this.btnV.Name = "btnV";
            this.btnV.Size = new System.Drawing.Size(44, 33);
            this.btnV.TabIndex = 72;
            this.btnV.Text = "...";
            this.btnV.UseVisualStyleBackColor = true;
            // 
            // label5
            // 
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new System.Drawing.Point(14, 217);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(118, 16);
            this.label5.TabIndex = 71;
            this.label5.Text = "Integrità del dato";
            // 
            // txtQ
            // 
            this.txtQ.AcceptsTab = true;
            this.txtQ.BackColor = System.Drawing.SystemColors.Window;
            this.txtQ.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtQ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtQ.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtQ.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtQ.Location = new System.Drawing.Point(187, 213);
            this.txtQ.Name = "txtQ";
            this.txtQ.ReadOnly = true;
            this.txtQ.Size = new System.Drawing.Size(295, 20);
            this.txtQ.TabIndex = 70;
			this.txtQ.TabStop = false;
            this.txtQ.Value = "";
            this.txtQ.WordWrap = false;
            // 
            // label4
            // 
            this.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label4.Location = new System.Drawing.Point(14, 184);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(65, 14);
            this.label4.TabIndex = 69;
            this.label4.Text = "Formula";
            // 
            // txtVFormula
            // 
            this.txtVFormula.AcceptsTab = true;
            this.txtVFormula.BackColor = System.Drawing.SystemColors.Window;
            this.txtVFormula.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtVFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtVFormula.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtVFormula.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtVFormula.Location = new System.Drawing.Point(187, 178);
            this.txtVFormula.Name = "txtVFormula";
            this.txtVFormula.Size = new System.Drawing.Size(204, 20);
            this.txtVFormula.TabIndex = 68;
			this.txtVFormula.TabStop = false;
            this.txtVFormula.Value = "";
            this.txtVFormula.WordWrap = false;
            // 
            // label3
            // 
            this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label3.Location = new System.Drawing.Point(14, 149);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(118, 16);
            this.label3.TabIndex = 67;
            this.label3.Text = "Unità di Misura";
            // 
            // txtVUM
            // 
            this.txtVUM.AcceptsTab = true;
            this.txtVUM.BackColor = System.Drawing.SystemColors.Window;
            this.txtVUM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtVUM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtVUM.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtVUM.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtVUM.Location = new System.Drawing.Point(187, 145);
            this.txtVUM.Name = "txtVUM";
            this.txtVUM.Size = new System.Drawing.Size(77, 20);
            this.txtVUM.TabIndex = 66;
			this.txtVUM.TabStop = false;
            this.txtVUM.Value = "";
            this.txtVUM.WordWrap = false;
            // 
            // label1
            // 
            this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label1.Location = new System.Drawing.Point(14, 82);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(118, 16);
            this.label1.TabIndex = 65;
            this.label1.Text = "Variabile";
            // 
            // txtV
            // 
            this.txtV.AcceptsTab = true;
            this.txtV.BackColor = System.Drawing.SystemColors.Window;
            this.txtV.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtV.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtV.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtV.Location = new System.Drawing.Point(187, 78);
            this.txtV.Name = "txtV";
            this.txtV.ReadOnly = true;
            this.txtV.Size = new System.Drawing.Size(295, 20);
            this.txtV.TabIndex = 64;
			this.txtV.TabStop = false;
            this.txtV.Value = "";
            this.txtV.WordWrap = false;
            // 
            // label2
            // 
            this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label2.Location = new System.Drawing.Point(14, 25);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(118, 16);
            this.label2.TabIndex = 63;
            this.label2.Text = "Descrizione";
            // 
            // txtDescription
            // 
            this.txtDescription.AcceptsTab = true;
            this.txtDescription.BackColor = System.Drawing.SystemColors.Window;
            this.txtDescription.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDescription.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDescription.Location = new System.Drawing.Point(187, 21);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(369, 20);
            this.txtDescription.TabIndex = 62;
			this.txtDescription.TabStop = false;
            this.txtDescription.Value = "";
            this.txtDescription.WordWrap = false;
            // 
            // tlbTarif
            // 
            this.tlbTarif.Controls.Add(this.label8);
            this.tlbTarif.Controls.Add(this.cmbPriceFormat);
            this.tlbTarif.Controls.Add(this.label11);
            this.tlbTarif.Controls.Add(this.txtFFormula);
            this.tlbTarif.Controls.Add(this.label10);
            this.tlbTarif.Controls.Add(this.txtFEU);
            this.tlbTarif.Controls.Add(this.label9);
            this.tlbTarif.Controls.Add(this.cmbTType);
            this.tlbTarif.Controls.Add(this.btnF3);
            this.tlbTarif.Controls.Add(this.lblF3);
            this.tlbTarif.Controls.Add(this.txtF3);
            this.tlbTarif.Controls.Add(this.btnF2);
            this.tlbTarif.Controls.Add(this.lblF2);
            this.tlbTarif.Controls.Add(this.txtF2);
            this.tlbTarif.Controls.Add(this.btnF1);
            this.tlbTarif.Controls.Add(this.label6);
            this.tlbTarif.Controls.Add(this.txtF1);
            this.tlbTarif.Location = new System.Drawing.Point(4, 22);
            this.tlbTarif.Name = "tlbTarif";
            this.tlbTarif.Size = new System.Drawing.Size(578, 260);
            this.tlbTarif.TabIndex = 4;
            this.tlbTarif.Text = "Tariffe";
            this.tlbTarif.UseVisualStyleBackColor = true;
            // 
            // label11
            // 
            this.label11.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label11.Location = new System.Drawing.Point(15, 94);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(65, 14);
            this.label11.TabIndex = 125;
            this.label11.Text = "Formula";
            // 
            // txtFFormula
            // 
            this.txtFFormula.AcceptsTab = true;
            this.txtFFormula.BackColor = System.Drawing.SystemColors.Window;
            this.txtFFormula.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtFFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtFFormula.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtFFormula.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtFFormula.Location = new System.Drawing.Point(188, 92);
            this.txtFFormula.Name = "txtFFormula";
            this.txtFFormula.Size = new System.Drawing.Size(204, 20);
            this.txtFFormula.TabIndex = 124;
			this.txtFFormula.TabStop = false;
            this.txtFFormula.Value = "";
            this.txtFFormula.WordWrap = false;
            // 
            // label10
            // 
            this.label10.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label10.Location = new System.Drawing.Point(15, 56);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(118, 16);
            this.label10.TabIndex = 123;
            this.label10.Text = "Unità di Misura Tariffa";
            // 
            // txtFEU
            // 
            this.txtFEU.AcceptsTab = true;
            this.txtFEU.BackColor = System.Drawing.SystemColors.Window;
            this.txtFEU.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtFEU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtFEU.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtFEU.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtFEU.Location = new System.Drawing.Point(188, 53);
            this.txtFEU.Name = "txtFEU";
            this.txtFEU.Size = new System.Drawing.Size(77, 20);
            this.txtFEU.TabIndex = 122;
			this.txtFEU.TabStop = false;
            this.txtFEU.Value = "";
            this.txtFEU.WordWrap = false;
            // 
            // label9
            // 
            this.label9.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label9.Location = new System.Drawing.Point(14, 16);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(168, 18);
            this.label9.TabIndex = 120;
            this.label9.Text = "Tipo di Tariffa";
            // 
            // cmbTType
            // 
            this.cmbTType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTType.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbTType.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbTType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTType.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbTType.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbTType.DrawBorder = true;
            this.cmbTType.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbTType.Location = new System.Drawing.Point(188, 15);
            this.cmbTType.MaxItems = 8;
            this.cmbTType.Name = "cmbTType";
            this.cmbTType.Radius = 0;
            this.cmbTType.SelectedIndex = -1;
            this.cmbTType.SelectedItem = null;
            this.cmbTType.Size = new System.Drawing.Size(369, 24);
            this.cmbTType.TabIndex = 121;
            // 
            // btnF3
            // 
            this.btnF3.Location = new System.Drawing.Point(513, 214);
            this.btnF3.Margin = new System.Windows.Forms.Padding(2);
            this.btnF3.Name = "btnF3";
            this.btnF3.Size = new System.Drawing.Size(44, 33);
            this.btnF3.TabIndex = 82;
            this.btnF3.Text = "...";
            this.btnF3.UseVisualStyleBackColor = true;
            // 
            // lblF3
            // 
            this.lblF3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblF3.Location = new System.Drawing.Point(14, 225);
            this.lblF3.Name = "lblF3";
            this.lblF3.Size = new System.Drawing.Size(118, 16);
            this.lblF3.TabIndex = 81;
            this.lblF3.Text = "Tariffa Fascia 3";
            // 
            // txtF3
            // 
            this.txtF3.AcceptsTab = true;
            this.txtF3.BackColor = System.Drawing.SystemColors.Window;
            this.txtF3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtF3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtF3.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtF3.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtF3.Location = new System.Drawing.Point(188, 222);
            this.txtF3.Name = "txtF3";
            this.txtF3.ReadOnly = true;
            this.txtF3.Size = new System.Drawing.Size(295, 20);
            this.txtF3.TabIndex = 80;
			this.txtF3.TabStop = false;
            this.txtF3.Value = "";
            this.txtF3.WordWrap = false;
            // 
            // btnF2
            // 
            this.btnF2.Location = new System.Drawing.Point(513, 168);
            this.btnF2.Margin = new System.Windows.Forms.Padding(2);
            this.btnF2.Name = "btnF2";
            this.btnF2.Size = new System.Drawing.Size(44, 33);
            this.btnF2.TabIndex = 79;
            this.btnF2.Text = "...";
            this.btnF2.UseVisualStyleBackColor = true;
            // 
            // lblF2
            // 
            this.lblF2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblF2.Location = new System.Drawing.Point(14, 179);
            this.lblF2.Name = "lblF2";
            this.lblF2.Size = new System.Drawing.Size(118, 16);
            this.lblF2.TabIndex = 78;
            this.lblF2.Text = "Tariffa Fascia 2";
            // 
            // txtF2
            // 
            this.txtF2.AcceptsTab = true;
            this.txtF2.BackColor = System.Drawing.SystemColors.Window;
            this.txtF2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtF2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtF2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtF2.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtF2.Location = new System.Drawing.Point(188, 176);
            this.txtF2.Name = "txtF2";
            this.txtF2.ReadOnly = true;
            this.txtF2.Size = new System.Drawing.Size(295, 20);
            this.txtF2.TabIndex = 77;
			this.txtF2.TabStop = false;
            this.txtF2.Value = "";
            this.txtF2.WordWrap = false;
            // 
            // btnF1
            // 
            this.btnF1.Location = new System.Drawing.Point(513, 122);
            this.btnF1.Margin = new System.Windows.Forms.Padding(2);
            this.btnF1.Name = "btnF1";
            this.btnF1.Size = new System.Drawing.Size(44, 33);
            this.btnF1.TabIndex = 76;
            this.btnF1.Text = "...";
            this.btnF1.UseVisualStyleBackColor = true;
            // 
            // label6
            // 
            this.label6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label6.Location = new System.Drawing.Point(14, 134);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(118, 16);
            this.label6.TabIndex = 75;
            this.label6.Text = "Tariffa Fascia 1";
            // 
            // txtF1
            // 
            this.txtF1.AcceptsTab = true;
            this.txtF1.BackColor = System.Drawing.SystemColors.Window;
            this.txtF1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtF1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtF1.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtF1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtF1.Location = new System.Drawing.Point(188, 130);
            this.txtF1.Name = "txtF1";
            this.txtF1.ReadOnly = true;
            this.txtF1.Size = new System.Drawing.Size(295, 20);
            this.txtF1.TabIndex = 74;
			this.txtF1.TabStop = false;
            this.txtF1.Value = "";
            this.txtF1.WordWrap = false;
            //
            // iml
            //
            this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
            this.iml.TransparentColor = System.Drawing.Color.Transparent;
            this.iml.Images.SetKeyName(0, "val.png");
            this.iml.Images.SetKeyName(1, "avgminmax.png");
            this.iml.Images.SetKeyName(2, "energycounter.png");
            this.iml.Images.SetKeyName(3, "task.png");
            // 
            // imlChannels
            // 
            this.imlChannels.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlChannels.ImageStream")));
            this.imlChannels.TransparentColor = System.Drawing.Color.Transparent;
            this.imlChannels.Images.SetKeyName(0, "serial.png");
            this.imlChannels.Images.SetKeyName(1, "ethernet.png");
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(92, 295);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(2);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(71, 32);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Annulla";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label7
            // 
            this.label7.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label7.Location = new System.Drawing.Point(319, 146);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(99, 18);
            this.label7.TabIndex = 122;
            this.label7.Text = "Formato";
            // 
            // cmbFormat
            // 
            this.cmbFormat.BackBorderColor = System.Drawing.Color.Black;
            this.cmbFormat.BackColor = System.Drawing.SystemColors.Window;
            this.cmbFormat.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbFormat.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbFormat.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFormat.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFormat.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbFormat.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbFormat.DrawBorder = true;
            this.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbFormat.Location = new System.Drawing.Point(424, 145);
            this.cmbFormat.MaxItems = 8;
            this.cmbFormat.Name = "cmbFormat";
            this.cmbFormat.Radius = 0;
            this.cmbFormat.SelectedIndex = -1;
            this.cmbFormat.SelectedItem = null;
            this.cmbFormat.Size = new System.Drawing.Size(132, 24);
            this.cmbFormat.TabIndex = 123;
            // 
            // label8
            // 
            this.label8.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label8.Location = new System.Drawing.Point(323, 55);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(81, 18);
            this.label8.TabIndex = 126;
            this.label8.Text = "Formato";
            // 
            // cmbPriceFormat
            // 
            this.cmbPriceFormat.BackBorderColor = System.Drawing.Color.Black;
            this.cmbPriceFormat.BackColor = System.Drawing.SystemColors.Window;
            this.cmbPriceFormat.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbPriceFormat.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbPriceFormat.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPriceFormat.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPriceFormat.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbPriceFormat.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbPriceFormat.DrawBorder = true;
            this.cmbPriceFormat.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbPriceFormat.Location = new System.Drawing.Point(425, 53);
            this.cmbPriceFormat.MaxItems = 8;
            this.cmbPriceFormat.Name = "cmbPriceFormat";
            this.cmbPriceFormat.Radius = 0;
            this.cmbPriceFormat.SelectedIndex = -1;
            this.cmbPriceFormat.SelectedItem = null;
            this.cmbPriceFormat.Size = new System.Drawing.Size(132, 24);
            this.cmbPriceFormat.TabIndex = 127;
            // 
            // UIMetacolumnProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(593, 335);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.tlb);
            this.Controls.Add(this.btnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIMetacolumnProperties";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Colonna";
            this.tlb.ResumeLayout(false);
            this.tlbGeneral.ResumeLayout(false);
            this.tlbGeneral.PerformLayout();
            this.tlbTarif.ResumeLayout(false);
            this.tlbTarif.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        #region Private Members
        
        /// <summary>
        /// The constructor reads this object and btnOk_Click writes back into it; the coordinate
        /// handler only checks whether it is an energy counter.
        /// </summary>
        private HistorianMC m_mc;
        /// <summary>
        /// Kept only to be passed to each UIMCCoordinateProperties the dialog opens.
        /// </summary>
        private List<HistorianTask> m_task;
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.TabControl tlb;
        private System.Windows.Forms.TabPage tlbGeneral;
        private System.Windows.Forms.Label label2;
        internal ExTextBox txtDescription;
        private System.Windows.Forms.TabPage tlbTarif;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.ImageList iml;
        private System.Windows.Forms.ImageList imlChannels;
        private System.Windows.Forms.Label label1;
        internal ExTextBox txtV;
        private System.Windows.Forms.Label label5;
        internal ExTextBox txtQ;
        private System.Windows.Forms.Label label4;
        internal ExTextBox txtVFormula;
        private System.Windows.Forms.Label label3;
        internal ExTextBox txtVUM;
        private System.Windows.Forms.Button btnQ;
        private System.Windows.Forms.Button btnV;

        private System.Windows.Forms.Button btnF3;
        private System.Windows.Forms.Label lblF3;
        internal ExTextBox txtF3;
        private System.Windows.Forms.Button btnF2;
        private System.Windows.Forms.Label lblF2;
        internal ExTextBox txtF2;
        private System.Windows.Forms.Button btnF1;
        private System.Windows.Forms.Label label6;
        internal ExTextBox txtF1;
        private System.Windows.Forms.Label label9;
        private SelectBox cmbTType;
        private System.Windows.Forms.Label label10;
        internal ExTextBox txtFEU;
        private System.Windows.Forms.Label label11;
        internal ExTextBox txtFFormula;
        private Checker chkPower;

        private Label label7;
        private SelectBox cmbFormat;
        private Label label8;
        private SelectBox cmbPriceFormat;
        #endregion
        
    }
}
