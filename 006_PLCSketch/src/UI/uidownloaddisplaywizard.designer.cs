namespace PLCSketch.UI
{
    partial class UIDownloadDisplayWizard
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDownloadDisplayWizard));
            this.btnClose = new RalroVio.Controls.exButton();
            this.btnNext = new RalroVio.Controls.exButton();
            this.panOperation1 = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblPressButtons = new System.Windows.Forms.Label();
            this.lblPressOK = new System.Windows.Forms.Label();
            this.panError = new System.Windows.Forms.Panel();
            this.lblErrorMessage = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.panSuccess = new System.Windows.Forms.Panel();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.panDownload = new System.Windows.Forms.Panel();
            this.lblProgressMessage = new System.Windows.Forms.Label();
            this.prgDownload = new System.Windows.Forms.ProgressBar();
            this.label3 = new System.Windows.Forms.Label();
            this.backgroundDownload = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerCheckButtons = new System.ComponentModel.BackgroundWorker();
            this.btnDownloadCancel = new RalroVio.Controls.exButton();
            this.help = new System.Windows.Forms.HelpProvider();
            this.panOperation1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panError.SuspendLayout();
            this.panSuccess.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.panDownload.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnClose
            // 
            this.btnClose.BackColor = System.Drawing.Color.Red;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnClose.Caption = "Chiudi";
            this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnClose.ForeColor = System.Drawing.Color.White;
            this.btnClose.Image = null;
            this.btnClose.Location = new System.Drawing.Point(515, 280);
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 9;
            this.btnClose.Size = new System.Drawing.Size(76, 30);
            this.btnClose.TabIndex = 30;
            this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnNext
            // 
            this.btnNext.BackColor = System.Drawing.Color.Red;
            this.btnNext.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
            this.btnNext.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnNext.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnNext.Caption = "Avanti>>";
            this.btnNext.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnNext.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnNext.ForeColor = System.Drawing.Color.White;
            this.btnNext.Image = null;
            this.btnNext.Location = new System.Drawing.Point(419, 280);
            this.btnNext.Name = "btnNext";
            this.btnNext.Radius = 9;
            this.btnNext.Size = new System.Drawing.Size(76, 30);
            this.btnNext.TabIndex = 28;
            this.btnNext.TrasparentColor = System.Drawing.Color.Purple;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // panOperation1
            // 
            this.panOperation1.Controls.Add(this.pictureBox1);
            this.panOperation1.Controls.Add(this.lblTitle);
            this.panOperation1.Controls.Add(this.lblPressButtons);
            this.panOperation1.Controls.Add(this.lblPressOK);
            this.panOperation1.Location = new System.Drawing.Point(0, 0);
            this.panOperation1.Name = "panOperation1";
            this.panOperation1.Size = new System.Drawing.Size(605, 274);
            this.panOperation1.TabIndex = 31;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::PLCSketch.Properties.Resources.hmi3;
            this.pictureBox1.Location = new System.Drawing.Point(151, 96);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(300, 165);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 29;
            this.pictureBox1.TabStop = false;
            // 
            // lblTitle
            // 
            this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold);
            this.lblTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblTitle.Location = new System.Drawing.Point(8, 10);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(562, 24);
            this.lblTitle.TabIndex = 24;
            this.lblTitle.Text = "Prepara il pannello per il download della configurazione";
            // 
            // lblPressButtons
            // 
            this.lblPressButtons.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPressButtons.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblPressButtons.Location = new System.Drawing.Point(9, 38);
            this.lblPressButtons.Name = "lblPressButtons";
            this.lblPressButtons.Size = new System.Drawing.Size(593, 44);
            this.lblPressButtons.TabIndex = 30;
            this.lblPressButtons.Text = "Premi i tasti Canc e Freccia Giù in modo contemporaneo poi rilascia il tasto Freccia Giù, allo spegnimento e riaccensione del display del pannello si è in modalità download.";
            // 
            // lblPressOK
            // 
            this.lblPressOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPressOK.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblPressOK.Location = new System.Drawing.Point(12, 38);
            this.lblPressOK.Name = "lblPressOK";
            this.lblPressOK.Size = new System.Drawing.Size(590, 21);
            this.lblPressOK.TabIndex = 31;
            this.lblPressOK.Text = "Ora il pannello è in modalità download, premi il bottone Avanti per procedere con il download.";
            // 
            // panError
            // 
            this.panError.Controls.Add(this.lblErrorMessage);
            this.panError.Controls.Add(this.label2);
            this.panError.Location = new System.Drawing.Point(0, 0);
            this.panError.Name = "panError";
            this.panError.Size = new System.Drawing.Size(605, 241);
            this.panError.TabIndex = 32;
            // 
            // lblErrorMessage
            // 
            this.lblErrorMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblErrorMessage.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblErrorMessage.Location = new System.Drawing.Point(9, 35);
            this.lblErrorMessage.Name = "lblErrorMessage";
            this.lblErrorMessage.Size = new System.Drawing.Size(596, 58);
            this.lblErrorMessage.TabIndex = 25;
            this.lblErrorMessage.Text = "Si è verificato un errore.";
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold);
            this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label2.Location = new System.Drawing.Point(8, 10);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(594, 24);
            this.label2.TabIndex = 24;
            this.label2.Text = "Download Interrotto";
            // 
            // panSuccess
            // 
            this.panSuccess.Controls.Add(this.pictureBox2);
            this.panSuccess.Controls.Add(this.label4);
            this.panSuccess.Controls.Add(this.label5);
            this.panSuccess.Location = new System.Drawing.Point(0, 0);
            this.panSuccess.Name = "panSuccess";
            this.panSuccess.Size = new System.Drawing.Size(599, 265);
            this.panSuccess.TabIndex = 34;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Image = global::PLCSketch.Properties.Resources.hmi3;
            this.pictureBox2.Location = new System.Drawing.Point(151, 87);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(300, 165);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox2.TabIndex = 28;
            this.pictureBox2.TabStop = false;
            // 
            // label4
            // 
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label4.Location = new System.Drawing.Point(9, 33);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(587, 51);
            this.label4.TabIndex = 27;
            this.label4.Text = resources.GetString("label4.Text");
            // 
            // label5
            // 
            this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold);
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new System.Drawing.Point(8, 7);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(562, 24);
            this.label5.TabIndex = 25;
            this.label5.Text = "Download avvenuto con successo";
            // 
            // panDownload
            // 
            this.panDownload.Controls.Add(this.lblProgressMessage);
            this.panDownload.Controls.Add(this.prgDownload);
            this.panDownload.Controls.Add(this.label3);
            this.panDownload.Location = new System.Drawing.Point(0, 0);
            this.panDownload.Name = "panDownload";
            this.panDownload.Size = new System.Drawing.Size(605, 213);
            this.panDownload.TabIndex = 33;
            // 
            // lblProgressMessage
            // 
            this.lblProgressMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProgressMessage.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblProgressMessage.Location = new System.Drawing.Point(15, 128);
            this.lblProgressMessage.Name = "lblProgressMessage";
            this.lblProgressMessage.Size = new System.Drawing.Size(576, 40);
            this.lblProgressMessage.TabIndex = 27;
            this.lblProgressMessage.Text = "Pronto per il download...";
            // 
            // prgDownload
            // 
            this.prgDownload.Location = new System.Drawing.Point(15, 96);
            this.prgDownload.Name = "prgDownload";
            this.prgDownload.Size = new System.Drawing.Size(576, 27);
            this.prgDownload.TabIndex = 26;
            // 
            // label3
            // 
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold);
            this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label3.Location = new System.Drawing.Point(8, 7);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(562, 24);
            this.label3.TabIndex = 25;
            this.label3.Text = "Download della configurazione sul pannello";
            // 
            // backgroundDownload
            // 
            this.backgroundDownload.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundDownload_DoWork);
            // 
            // backgroundWorkerCheckButtons
            // 
            this.backgroundWorkerCheckButtons.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundWorkerCheckButtons_DoWork);
            // 
            // btnDownloadCancel
            // 
            this.btnDownloadCancel.BackColor = System.Drawing.Color.Red;
            this.btnDownloadCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
            this.btnDownloadCancel.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.btnDownloadCancel.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.btnDownloadCancel.Caption = "Annulla Download";
            this.btnDownloadCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDownloadCancel.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnDownloadCancel.ForeColor = System.Drawing.Color.White;
            this.btnDownloadCancel.Image = null;
            this.btnDownloadCancel.Location = new System.Drawing.Point(12, 280);
            this.btnDownloadCancel.Name = "btnDownloadCancel";
            this.btnDownloadCancel.Radius = 9;
            this.btnDownloadCancel.Size = new System.Drawing.Size(138, 30);
            this.btnDownloadCancel.TabIndex = 35;
            this.btnDownloadCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDownloadCancel.Click += new System.EventHandler(this.btnDownloadCancel_Click);
            // 
            // help
            // 
            this.help.HelpNamespace = "Help.chm";
            // 
            // UIDownloadDisplayWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(607, 316);
            this.Controls.Add(this.btnDownloadCancel);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.panOperation1);
            this.Controls.Add(this.panDownload);
            this.Controls.Add(this.panSuccess);
            this.Controls.Add(this.panError);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, "panel_download");
            this.help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIDownloadDisplayWizard";
            this.help.SetShowHelp(this, true);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Download Configurazione Pannello Operatore";
            this.panOperation1.ResumeLayout(false);
            this.panOperation1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panError.ResumeLayout(false);
            this.panSuccess.ResumeLayout(false);
            this.panSuccess.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.panDownload.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private RalroVio.Controls.exButton btnClose;
        private RalroVio.Controls.exButton btnNext;
        private System.Windows.Forms.Panel panOperation1;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.Panel panError;
        private System.Windows.Forms.Label lblErrorMessage;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panDownload;
        private System.Windows.Forms.Label lblProgressMessage;
        private System.Windows.Forms.ProgressBar prgDownload;
        private System.Windows.Forms.Label label3;
        private System.ComponentModel.BackgroundWorker backgroundDownload;
        private System.Windows.Forms.Panel panSuccess;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblPressButtons;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Label lblPressOK;
        private System.ComponentModel.BackgroundWorker backgroundWorkerCheckButtons;
        private RalroVio.Controls.exButton btnDownloadCancel;
        private System.Windows.Forms.HelpProvider help;
    }
}
