/*
 * Modal dialog that asks for a start and end device code, each entered in a spin box limited to
 * 1–254 and shown in hexadecimal unless the constructor is passed false. On Ok, the values are
 * copied into the public fields CodeL and CodeH and the dialog closes with OK, but only when start
 * ≤ end. Cancel closes it with Cancel. In that case the fields keep their initial value of 1.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.Properties;

namespace PLCSketch.UI
{
    /// <summary>
    /// Richiesta dell'intervallo di codici dispositivo
    /// </summary>
    public class UIExternalHMIWizard : Form
    {
		private System.ComponentModel.IContainer components;

        public UIExternalHMIWizard(bool hex=true)
        {
            CodeL = 1;
            CodeH = 1;
            InitializeComponent();
            // Set after InitializeComponent, which itself sets Hexadecimal to true, so the
            // argument has the final say.
            udCodeL.Hexadecimal = hex;
            udCodeH.Hexadecimal = hex;
        }

		private TitleBar titleBar1;
		private exButton btnCancel;
		private exButton btnOk;
		private NumericUpDown udCodeL;
		private NumericUpDown udCodeH;
		private Label lblRename;
        private Label label1;
        public int CodeL;
        public int CodeH;

		private void btnOk_Click(object sender, EventArgs e)
		{
            // If the start is above the end (say 0x20 and 0x10), nothing happens and the dialog
            // stays open with no message.
            if (udCodeL.Value<=udCodeH.Value)
            {
                CodeL = (int)udCodeL.Value;
                CodeH = (int)udCodeH.Value;
                this.DialogResult = DialogResult.OK;
            }
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult=DialogResult.Cancel;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form
		private void InitializeComponent()
		{
            this.titleBar1 = new RalroVio.Controls.TitleBar();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.btnOk = new RalroVio.Controls.exButton();
            this.udCodeL = new System.Windows.Forms.NumericUpDown();
            this.udCodeH = new System.Windows.Forms.NumericUpDown();
            this.lblRename = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.titleBar1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udCodeL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.udCodeH)).BeginInit();
            this.SuspendLayout();
            // 
            // titleBar1
            // 
            this.titleBar1.Angle = 45F;
            this.titleBar1.Border = true;
            this.titleBar1.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.titleBar1.Controls.Add(this.btnCancel);
            this.titleBar1.Controls.Add(this.btnOk);
            this.titleBar1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.titleBar1.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.titleBar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.titleBar1.ForeColor = System.Drawing.Color.White;
            this.titleBar1.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.titleBar1.Location = new System.Drawing.Point(0, 115);
            this.titleBar1.Name = "titleBar1";
            this.titleBar1.Size = new System.Drawing.Size(318, 44);
            this.titleBar1.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.titleBar1.TabIndex = 0;
            this.titleBar1.Title = null;
            this.titleBar1.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.SystemColors.Window;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = null;
            this.btnCancel.Location = new System.Drawing.Point(109, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 7;
            this.btnCancel.Size = new System.Drawing.Size(76, 30);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.SystemColors.Window;
            this.btnOk.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOk.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOk.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOk.Caption = "Ok";
            this.btnOk.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.btnOk.ForeColor = System.Drawing.Color.White;
            this.btnOk.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnOk.Location = new System.Drawing.Point(12, 8);
            this.btnOk.Name = "btnOk";
            this.btnOk.Radius = 7;
            this.btnOk.Size = new System.Drawing.Size(76, 30);
            this.btnOk.TabIndex = 0;
            this.btnOk.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // udCodeL
            // 
            this.udCodeL.Hexadecimal = true;
            this.udCodeL.Location = new System.Drawing.Point(191, 26);
            this.udCodeL.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.udCodeL.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.udCodeL.Name = "udCodeL";
            this.udCodeL.Size = new System.Drawing.Size(48, 20);
            this.udCodeL.TabIndex = 3;
            this.udCodeL.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // udCodeH
            // 
            this.udCodeH.Hexadecimal = true;
            this.udCodeH.Location = new System.Drawing.Point(191, 70);
            this.udCodeH.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.udCodeH.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.udCodeH.Name = "udCodeH";
            this.udCodeH.Size = new System.Drawing.Size(48, 20);
            this.udCodeH.TabIndex = 4;
            this.udCodeH.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lblRename
            // 
            this.lblRename.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblRename.Location = new System.Drawing.Point(24, 28);
            this.lblRename.Name = "lblRename";
            this.lblRename.Size = new System.Drawing.Size(148, 18);
            this.lblRename.TabIndex = 12;
            this.lblRename.Text = "Codice dispositivo Iniziale";
            // 
            // label1
            // 
            this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label1.Location = new System.Drawing.Point(24, 72);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(148, 18);
            this.label1.TabIndex = 13;
            this.label1.Text = "Codice Dispositivo Fnale";
            // 
            // UIExternalHMIWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(318, 159);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblRename);
            this.Controls.Add(this.udCodeH);
            this.Controls.Add(this.udCodeL);
            this.Controls.Add(this.titleBar1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIExternalHMIWizard";
            this.Text = "Wizard creazione albero punti";
            this.titleBar1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.udCodeL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.udCodeH)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
