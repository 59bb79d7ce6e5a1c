namespace PLCSketch.UI
{
    partial class UIHistorianProperties
    {
        /// <summary>
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem(new string[] {"sadas"}, "energycounter.png", System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F));
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIHistorianProperties));
            System.Windows.Forms.ListViewItem listViewItem2 = new System.Windows.Forms.ListViewItem(new string[] {"sadas"}, "task.png", System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F));
            System.Windows.Forms.ListViewItem listViewItem3 = new System.Windows.Forms.ListViewItem(new string[] {"sadas"}, 0, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F));
            this.btnOk = new System.Windows.Forms.Button();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.label8 = new System.Windows.Forms.Label();
            this.txtService = new RalroVio.Controls.ExTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbWhoRun = new RalroVio.Controls.SelectBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtName = new RalroVio.Controls.ExTextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtDescription = new RalroVio.Controls.ExTextBox();
            this.tabPage5 = new System.Windows.Forms.TabPage();
            this.lbldbtimetotal = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbSampleEvery = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbSamples = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbSampleTime = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbCacheSize = new RalroVio.Controls.SelectBox();
            this.chkIntegrateSecurity = new RalroVio.Controls.Checker();
            this.label16 = new System.Windows.Forms.Label();
            this.txtDBCatalog = new RalroVio.Controls.ExTextBox();
            this.label15 = new System.Windows.Forms.Label();
            this.txtDBPassword = new RalroVio.Controls.ExTextBox();
            this.label14 = new System.Windows.Forms.Label();
            this.txtDBUsername = new RalroVio.Controls.ExTextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.txtDBName = new RalroVio.Controls.ExTextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.txtDBTable = new RalroVio.Controls.ExTextBox();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.btnDWCol = new System.Windows.Forms.Button();
            this.btnUpCol = new System.Windows.Forms.Button();
            this.btnModifyCol = new System.Windows.Forms.Button();
            this.btnDeleteCol = new System.Windows.Forms.Button();
            this.btnAddEnegyCounter = new System.Windows.Forms.Button();
            this.btnAddAvgMinMax = new System.Windows.Forms.Button();
            this.btnAddSimpleCol = new System.Windows.Forms.Button();
            this.lswColumns = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.btnTaskDown = new System.Windows.Forms.Button();
            this.btnTaskUp = new System.Windows.Forms.Button();
            this.btnModifyTask = new System.Windows.Forms.Button();
            this.btnDeleteTask = new System.Windows.Forms.Button();
            this.btnAddTask = new System.Windows.Forms.Button();
            this.lswTasks = new System.Windows.Forms.ListView();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader15 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader14 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader13 = new System.Windows.Forms.ColumnHeader();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.btnDownChannel = new System.Windows.Forms.Button();
            this.btnUpChannel = new System.Windows.Forms.Button();
            this.btnModifyChannel = new System.Windows.Forms.Button();
            this.btnDeleteChannel = new System.Windows.Forms.Button();
            this.btnAddTCPChannel = new System.Windows.Forms.Button();
            this.btnAddSerialChannel = new System.Windows.Forms.Button();
            this.lswChannels = new System.Windows.Forms.ListView();
            this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader12 = new System.Windows.Forms.ColumnHeader();
            this.imlChannels = new System.Windows.Forms.ImageList(this.components);
            this.btnCancel = new System.Windows.Forms.Button();
            this.chkOPCQualityMode = new RalroVio.Controls.Checker();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage5.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(11, 436);
            this.btnOk.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(71, 32);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage5);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Controls.Add(this.tabPage4);
            this.tabControl1.Location = new System.Drawing.Point(3, 4);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(723, 427);
            this.tabControl1.TabIndex = 1;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.label8);
            this.tabPage1.Controls.Add(this.txtService);
            this.tabPage1.Controls.Add(this.label3);
            this.tabPage1.Controls.Add(this.cmbWhoRun);
            this.tabPage1.Controls.Add(this.label1);
            this.tabPage1.Controls.Add(this.txtName);
            this.tabPage1.Controls.Add(this.label2);
            this.tabPage1.Controls.Add(this.txtDescription);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3, 3, 3, 3);
            this.tabPage1.Size = new System.Drawing.Size(715, 401);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Generale";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // label8
            // 
            this.label8.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label8.Location = new System.Drawing.Point(16, 165);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(350, 16);
            this.label8.TabIndex = 121;
            this.label8.Text = "Servizio a cui connettersi in caso di uso del solo DB";
            // 
            // txtService
            // 
            this.txtService.AcceptsTab = true;
            this.txtService.BackColor = System.Drawing.SystemColors.Window;
            this.txtService.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtService.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtService.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtService.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtService.Location = new System.Drawing.Point(372, 161);
            this.txtService.Name = "txtService";
            this.txtService.Size = new System.Drawing.Size(328, 20);
            this.txtService.TabIndex = 120;
            this.txtService.TabStop = false;
            this.txtService.Value = "";
            this.txtService.WordWrap = false;
            // 
            // label3
            // 
            this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label3.Location = new System.Drawing.Point(16, 115);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(168, 18);
            this.label3.TabIndex = 118;
            this.label3.Text = "Modalità funzionamento";
            // 
            // cmbWhoRun
            // 
            this.cmbWhoRun.BackBorderColor = System.Drawing.Color.Black;
            this.cmbWhoRun.BackColor = System.Drawing.SystemColors.Window;
            this.cmbWhoRun.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbWhoRun.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbWhoRun.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWhoRun.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWhoRun.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbWhoRun.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbWhoRun.DrawBorder = true;
            this.cmbWhoRun.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbWhoRun.Location = new System.Drawing.Point(372, 109);
            this.cmbWhoRun.MaxItems = 8;
            this.cmbWhoRun.Name = "cmbWhoRun";
            this.cmbWhoRun.Radius = 0;
            this.cmbWhoRun.SelectedIndex = -1;
            this.cmbWhoRun.SelectedItem = null;
            this.cmbWhoRun.Size = new System.Drawing.Size(328, 24);
            this.cmbWhoRun.TabIndex = 119;
            // 
            // label1
            // 
            this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label1.Location = new System.Drawing.Point(16, 18);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(168, 17);
            this.label1.TabIndex = 65;
            this.label1.Text = "Nome";
            // 
            // txtName
            // 
            this.txtName.AcceptsTab = true;
            this.txtName.BackColor = System.Drawing.SystemColors.Window;
            this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtName.Location = new System.Drawing.Point(372, 15);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(328, 20);
            this.txtName.TabIndex = 64;
            this.txtName.TabStop = false;
            this.txtName.Value = "";
            this.txtName.WordWrap = false;
            // 
            // label2
            // 
            this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label2.Location = new System.Drawing.Point(16, 64);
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
            this.txtDescription.Location = new System.Drawing.Point(372, 60);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(328, 20);
            this.txtDescription.TabIndex = 62;
            this.txtDescription.TabStop = false;
            this.txtDescription.Value = "";
            this.txtDescription.WordWrap = false;
            // 
            // tabPage5
            // 
            this.tabPage5.Controls.Add(this.chkOPCQualityMode);
            this.tabPage5.Controls.Add(this.lbldbtimetotal);
            this.tabPage5.Controls.Add(this.label6);
            this.tabPage5.Controls.Add(this.cmbSampleEvery);
            this.tabPage5.Controls.Add(this.label4);
            this.tabPage5.Controls.Add(this.cmbSamples);
            this.tabPage5.Controls.Add(this.label5);
            this.tabPage5.Controls.Add(this.cmbSampleTime);
            this.tabPage5.Controls.Add(this.label7);
            this.tabPage5.Controls.Add(this.cmbCacheSize);
            this.tabPage5.Controls.Add(this.chkIntegrateSecurity);
            this.tabPage5.Controls.Add(this.label16);
            this.tabPage5.Controls.Add(this.txtDBCatalog);
            this.tabPage5.Controls.Add(this.label15);
            this.tabPage5.Controls.Add(this.txtDBPassword);
            this.tabPage5.Controls.Add(this.label14);
            this.tabPage5.Controls.Add(this.txtDBUsername);
            this.tabPage5.Controls.Add(this.label13);
            this.tabPage5.Controls.Add(this.txtDBName);
            this.tabPage5.Controls.Add(this.label12);
            this.tabPage5.Controls.Add(this.txtDBTable);
            this.tabPage5.Location = new System.Drawing.Point(4, 22);
            this.tabPage5.Name = "tabPage5";
            this.tabPage5.Size = new System.Drawing.Size(715, 401);
            this.tabPage5.TabIndex = 4;
            this.tabPage5.Text = "Database e Registrazione";
            this.tabPage5.UseVisualStyleBackColor = true;
            // 
            // lbldbtimetotal
            // 
            this.lbldbtimetotal.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbldbtimetotal.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lbldbtimetotal.Location = new System.Drawing.Point(277, 293);
            this.lbldbtimetotal.Name = "lbldbtimetotal";
            this.lbldbtimetotal.Size = new System.Drawing.Size(199, 18);
            this.lbldbtimetotal.TabIndex = 120;
            this.lbldbtimetotal.Text = "1 Anno";
            // 
            // label6
            // 
            this.label6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label6.Location = new System.Drawing.Point(15, 255);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(250, 18);
            this.label6.TabIndex = 118;
            this.label6.Text = "Numero di misure per ogni registrazione";
            // 
            // cmbSampleEvery
            // 
            this.cmbSampleEvery.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSampleEvery.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSampleEvery.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSampleEvery.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSampleEvery.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSampleEvery.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSampleEvery.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSampleEvery.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSampleEvery.DrawBorder = true;
            this.cmbSampleEvery.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbSampleEvery.Location = new System.Drawing.Point(510, 253);
            this.cmbSampleEvery.MaxItems = 8;
            this.cmbSampleEvery.Name = "cmbSampleEvery";
            this.cmbSampleEvery.Radius = 0;
            this.cmbSampleEvery.SelectedIndex = -1;
            this.cmbSampleEvery.SelectedItem = null;
            this.cmbSampleEvery.Size = new System.Drawing.Size(184, 24);
            this.cmbSampleEvery.TabIndex = 119;
            // 
            // label4
            // 
            this.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label4.Location = new System.Drawing.Point(15, 293);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(250, 18);
            this.label4.TabIndex = 112;
            this.label4.Text = "Numero di Campioni Massimo prima ricopertura";
            // 
            // cmbSamples
            // 
            this.cmbSamples.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSamples.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSamples.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSamples.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSamples.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSamples.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSamples.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSamples.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSamples.DrawBorder = true;
            this.cmbSamples.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbSamples.Location = new System.Drawing.Point(510, 293);
            this.cmbSamples.MaxItems = 8;
            this.cmbSamples.Name = "cmbSamples";
            this.cmbSamples.Radius = 0;
            this.cmbSamples.SelectedIndex = -1;
            this.cmbSamples.SelectedItem = null;
            this.cmbSamples.Size = new System.Drawing.Size(184, 24);
            this.cmbSamples.TabIndex = 116;
            // 
            // label5
            // 
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new System.Drawing.Point(15, 216);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(152, 18);
            this.label5.TabIndex = 113;
            this.label5.Text = "Intervallo di Registrazione";
            // 
            // cmbSampleTime
            // 
            this.cmbSampleTime.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSampleTime.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSampleTime.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSampleTime.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSampleTime.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSampleTime.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSampleTime.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSampleTime.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSampleTime.DrawBorder = true;
            this.cmbSampleTime.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbSampleTime.Location = new System.Drawing.Point(510, 215);
            this.cmbSampleTime.MaxItems = 8;
            this.cmbSampleTime.Name = "cmbSampleTime";
            this.cmbSampleTime.Radius = 0;
            this.cmbSampleTime.SelectedIndex = -1;
            this.cmbSampleTime.SelectedItem = null;
            this.cmbSampleTime.Size = new System.Drawing.Size(184, 24);
            this.cmbSampleTime.TabIndex = 117;
            // 
            // label7
            // 
            this.label7.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label7.Location = new System.Drawing.Point(15, 329);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(188, 19);
            this.label7.TabIndex = 115;
            this.label7.Text = "Registra nel database ogni";
            this.label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // cmbCacheSize
            // 
            this.cmbCacheSize.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCacheSize.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCacheSize.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbCacheSize.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbCacheSize.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCacheSize.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCacheSize.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbCacheSize.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbCacheSize.DrawBorder = true;
            this.cmbCacheSize.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbCacheSize.Location = new System.Drawing.Point(510, 332);
            this.cmbCacheSize.MaxItems = 8;
            this.cmbCacheSize.Name = "cmbCacheSize";
            this.cmbCacheSize.Radius = 0;
            this.cmbCacheSize.SelectedIndex = -1;
            this.cmbCacheSize.SelectedItem = null;
            this.cmbCacheSize.Size = new System.Drawing.Size(184, 24);
            this.cmbCacheSize.TabIndex = 114;
            // 
            // chkIntegrateSecurity
            // 
            this.chkIntegrateSecurity.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkIntegrateSecurity.Caption = "Accesso con untente Windows";
            this.chkIntegrateSecurity.Checked = false;
            this.chkIntegrateSecurity.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkIntegrateSecurity.ForeColor = System.Drawing.SystemColors.WindowText;
            this.chkIntegrateSecurity.Location = new System.Drawing.Point(280, 56);
            this.chkIntegrateSecurity.Name = "chkIntegrateSecurity";
            this.chkIntegrateSecurity.Size = new System.Drawing.Size(196, 20);
            this.chkIntegrateSecurity.TabIndex = 111;
            this.chkIntegrateSecurity.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label16
            // 
            this.label16.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label16.Location = new System.Drawing.Point(15, 136);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(391, 18);
            this.label16.TabIndex = 110;
            this.label16.Text = "Nome del catalogo SQL Server";
            // 
            // txtDBCatalog
            // 
            this.txtDBCatalog.AcceptsTab = true;
            this.txtDBCatalog.BackColor = System.Drawing.SystemColors.Window;
            this.txtDBCatalog.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDBCatalog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDBCatalog.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDBCatalog.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDBCatalog.Location = new System.Drawing.Point(510, 134);
            this.txtDBCatalog.Name = "txtDBCatalog";
            this.txtDBCatalog.Size = new System.Drawing.Size(184, 20);
            this.txtDBCatalog.TabIndex = 109;
            this.txtDBCatalog.TabStop = false;
            this.txtDBCatalog.Value = "";
            this.txtDBCatalog.WordWrap = false;
            // 
            // label15
            // 
            this.label15.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label15.Location = new System.Drawing.Point(15, 97);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(391, 18);
            this.label15.TabIndex = 108;
            this.label15.Text = "Password DB SQL";
            // 
            // txtDBPassword
            // 
            this.txtDBPassword.AcceptsTab = true;
            this.txtDBPassword.BackColor = System.Drawing.SystemColors.Window;
            this.txtDBPassword.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDBPassword.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDBPassword.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDBPassword.Location = new System.Drawing.Point(510, 95);
            this.txtDBPassword.Name = "txtDBPassword";
            this.txtDBPassword.Size = new System.Drawing.Size(184, 20);
            this.txtDBPassword.TabIndex = 107;
            this.txtDBPassword.TabStop = false;
            this.txtDBPassword.Value = "";
            this.txtDBPassword.WordWrap = false;
            // 
            // label14
            // 
            this.label14.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label14.Location = new System.Drawing.Point(15, 58);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(391, 18);
            this.label14.TabIndex = 106;
            this.label14.Text = "Nome utente DB SQL";
            // 
            // txtDBUsername
            // 
            this.txtDBUsername.AcceptsTab = true;
            this.txtDBUsername.BackColor = System.Drawing.SystemColors.Window;
            this.txtDBUsername.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDBUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDBUsername.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDBUsername.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDBUsername.Location = new System.Drawing.Point(510, 56);
            this.txtDBUsername.Name = "txtDBUsername";
            this.txtDBUsername.Size = new System.Drawing.Size(184, 20);
            this.txtDBUsername.TabIndex = 105;
            this.txtDBUsername.TabStop = false;
            this.txtDBUsername.Value = "";
            this.txtDBUsername.WordWrap = false;
            // 
            // label13
            // 
            this.label13.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label13.Location = new System.Drawing.Point(15, 21);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(391, 18);
            this.label13.TabIndex = 104;
            this.label13.Text = "Stringa di connessione al DB SQL";
            // 
            // txtDBName
            // 
            this.txtDBName.AcceptsTab = true;
            this.txtDBName.BackColor = System.Drawing.SystemColors.Window;
            this.txtDBName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDBName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDBName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDBName.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDBName.Location = new System.Drawing.Point(510, 19);
            this.txtDBName.Name = "txtDBName";
            this.txtDBName.Size = new System.Drawing.Size(184, 20);
            this.txtDBName.TabIndex = 103;
            this.txtDBName.TabStop = false;
            this.txtDBName.Value = "";
            this.txtDBName.WordWrap = false;
            // 
            // label12
            // 
            this.label12.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label12.Location = new System.Drawing.Point(15, 176);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(391, 18);
            this.label12.TabIndex = 102;
            this.label12.Text = "Nome della tabella";
            // 
            // txtDBTable
            // 
            this.txtDBTable.AcceptsTab = true;
            this.txtDBTable.BackColor = System.Drawing.SystemColors.Window;
            this.txtDBTable.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDBTable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDBTable.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDBTable.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDBTable.Location = new System.Drawing.Point(510, 174);
            this.txtDBTable.Name = "txtDBTable";
            this.txtDBTable.Size = new System.Drawing.Size(184, 20);
            this.txtDBTable.TabIndex = 101;
            this.txtDBTable.TabStop = false;
            this.txtDBTable.Value = "";
            this.txtDBTable.WordWrap = false;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.btnDWCol);
            this.tabPage2.Controls.Add(this.btnUpCol);
            this.tabPage2.Controls.Add(this.btnModifyCol);
            this.tabPage2.Controls.Add(this.btnDeleteCol);
            this.tabPage2.Controls.Add(this.btnAddEnegyCounter);
            this.tabPage2.Controls.Add(this.btnAddAvgMinMax);
            this.tabPage2.Controls.Add(this.btnAddSimpleCol);
            this.tabPage2.Controls.Add(this.lswColumns);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3, 3, 3, 3);
            this.tabPage2.Size = new System.Drawing.Size(715, 401);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Variabili e Contatori";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // btnDWCol
            // 
            this.btnDWCol.Location = new System.Drawing.Point(671, 361);
            this.btnDWCol.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnDWCol.Name = "btnDWCol";
            this.btnDWCol.Size = new System.Drawing.Size(39, 34);
            this.btnDWCol.TabIndex = 87;
            this.btnDWCol.Text = "GIU";
            this.btnDWCol.UseVisualStyleBackColor = true;
            this.btnDWCol.Click += new System.EventHandler(this.btnDWCol_Click);
            // 
            // btnUpCol
            // 
            this.btnUpCol.Location = new System.Drawing.Point(615, 361);
            this.btnUpCol.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnUpCol.Name = "btnUpCol";
            this.btnUpCol.Size = new System.Drawing.Size(39, 34);
            this.btnUpCol.TabIndex = 86;
            this.btnUpCol.Text = "SU";
            this.btnUpCol.UseVisualStyleBackColor = true;
            this.btnUpCol.Click += new System.EventHandler(this.btnUpCol_Click);
            // 
            // btnModifyCol
            // 
            this.btnModifyCol.Location = new System.Drawing.Point(615, 319);
            this.btnModifyCol.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnModifyCol.Name = "btnModifyCol";
            this.btnModifyCol.Size = new System.Drawing.Size(95, 34);
            this.btnModifyCol.TabIndex = 85;
            this.btnModifyCol.Text = "Modifica";
            this.btnModifyCol.UseVisualStyleBackColor = true;
            this.btnModifyCol.Click += new System.EventHandler(this.btnModifyCol_Click);
            // 
            // btnDeleteCol
            // 
            this.btnDeleteCol.Location = new System.Drawing.Point(615, 281);
            this.btnDeleteCol.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnDeleteCol.Name = "btnDeleteCol";
            this.btnDeleteCol.Size = new System.Drawing.Size(95, 34);
            this.btnDeleteCol.TabIndex = 84;
            this.btnDeleteCol.Text = "Elimina";
            this.btnDeleteCol.UseVisualStyleBackColor = true;
            this.btnDeleteCol.Click += new System.EventHandler(this.btnDeleteCol_Click);
            // 
            // btnAddEnegyCounter
            // 
            this.btnAddEnegyCounter.Location = new System.Drawing.Point(615, 122);
            this.btnAddEnegyCounter.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddEnegyCounter.Name = "btnAddEnegyCounter";
            this.btnAddEnegyCounter.Size = new System.Drawing.Size(95, 54);
            this.btnAddEnegyCounter.TabIndex = 82;
            this.btnAddEnegyCounter.Text = "Aggiungi Contatore Energia";
            this.btnAddEnegyCounter.UseVisualStyleBackColor = true;
            this.btnAddEnegyCounter.Click += new System.EventHandler(this.btnAddEnegyCounter_Click);
            // 
            // btnAddAvgMinMax
            // 
            this.btnAddAvgMinMax.Location = new System.Drawing.Point(615, 64);
            this.btnAddAvgMinMax.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddAvgMinMax.Name = "btnAddAvgMinMax";
            this.btnAddAvgMinMax.Size = new System.Drawing.Size(95, 54);
            this.btnAddAvgMinMax.TabIndex = 81;
            this.btnAddAvgMinMax.Text = "Aggiungi  Media Min Max";
            this.btnAddAvgMinMax.UseVisualStyleBackColor = true;
            this.btnAddAvgMinMax.Click += new System.EventHandler(this.btnAddAvgMinMax_Click);
            // 
            // btnAddSimpleCol
            // 
            this.btnAddSimpleCol.Location = new System.Drawing.Point(615, 6);
            this.btnAddSimpleCol.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddSimpleCol.Name = "btnAddSimpleCol";
            this.btnAddSimpleCol.Size = new System.Drawing.Size(95, 54);
            this.btnAddSimpleCol.TabIndex = 80;
            this.btnAddSimpleCol.Text = "Aggiungi Valore Semplice";
            this.btnAddSimpleCol.UseVisualStyleBackColor = true;
            this.btnAddSimpleCol.Click += new System.EventHandler(this.btnAddSimpleCol_Click);
            // 
            // lswColumns
            // 
            this.lswColumns.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader3,
            this.columnHeader2,
            this.columnHeader4});
            this.lswColumns.FullRowSelect = true;
            this.lswColumns.GridLines = true;
            this.lswColumns.HideSelection = false;
            listViewItem1.StateImageIndex = 0;
            this.lswColumns.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem1});
            this.lswColumns.Location = new System.Drawing.Point(6, 6);
            this.lswColumns.MultiSelect = false;
            this.lswColumns.Name = "lswColumns";
            this.lswColumns.ShowGroups = false;
            this.lswColumns.ShowItemToolTips = true;
            this.lswColumns.Size = new System.Drawing.Size(604, 389);
            this.lswColumns.SmallImageList = this.iml;
            this.lswColumns.TabIndex = 79;
            this.lswColumns.UseCompatibleStateImageBehavior = false;
            this.lswColumns.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "No.";
            this.columnHeader1.Width = 70;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Descrizione";
            this.columnHeader3.Width = 170;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Ingegnerizzazione";
            this.columnHeader2.Width = 130;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Colonne DB";
            this.columnHeader4.Width = 210;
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
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.btnTaskDown);
            this.tabPage3.Controls.Add(this.btnTaskUp);
            this.tabPage3.Controls.Add(this.btnModifyTask);
            this.tabPage3.Controls.Add(this.btnDeleteTask);
            this.tabPage3.Controls.Add(this.btnAddTask);
            this.tabPage3.Controls.Add(this.lswTasks);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(715, 401);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Task Comunicazione";
            this.tabPage3.UseVisualStyleBackColor = true;
            // 
            // btnTaskDown
            // 
            this.btnTaskDown.Location = new System.Drawing.Point(671, 364);
            this.btnTaskDown.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnTaskDown.Name = "btnTaskDown";
            this.btnTaskDown.Size = new System.Drawing.Size(39, 34);
            this.btnTaskDown.TabIndex = 95;
            this.btnTaskDown.Text = "GIU";
            this.btnTaskDown.UseVisualStyleBackColor = true;
            this.btnTaskDown.Click += new System.EventHandler(this.btnTaskDown_Click);
            // 
            // btnTaskUp
            // 
            this.btnTaskUp.Location = new System.Drawing.Point(615, 364);
            this.btnTaskUp.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnTaskUp.Name = "btnTaskUp";
            this.btnTaskUp.Size = new System.Drawing.Size(39, 34);
            this.btnTaskUp.TabIndex = 94;
            this.btnTaskUp.Text = "SU";
            this.btnTaskUp.UseVisualStyleBackColor = true;
            this.btnTaskUp.Click += new System.EventHandler(this.btnTaskUp_Click);
            // 
            // btnModifyTask
            // 
            this.btnModifyTask.Location = new System.Drawing.Point(615, 322);
            this.btnModifyTask.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnModifyTask.Name = "btnModifyTask";
            this.btnModifyTask.Size = new System.Drawing.Size(95, 34);
            this.btnModifyTask.TabIndex = 93;
            this.btnModifyTask.Text = "Modifica";
            this.btnModifyTask.UseVisualStyleBackColor = true;
            this.btnModifyTask.Click += new System.EventHandler(this.btnModifyTask_Click);
            // 
            // btnDeleteTask
            // 
            this.btnDeleteTask.Location = new System.Drawing.Point(615, 284);
            this.btnDeleteTask.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnDeleteTask.Name = "btnDeleteTask";
            this.btnDeleteTask.Size = new System.Drawing.Size(95, 34);
            this.btnDeleteTask.TabIndex = 92;
            this.btnDeleteTask.Text = "Elimina";
            this.btnDeleteTask.UseVisualStyleBackColor = true;
            this.btnDeleteTask.Click += new System.EventHandler(this.btnDeleteTask_Click);
            // 
            // btnAddTask
            // 
            this.btnAddTask.Location = new System.Drawing.Point(615, 5);
            this.btnAddTask.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddTask.Name = "btnAddTask";
            this.btnAddTask.Size = new System.Drawing.Size(95, 54);
            this.btnAddTask.TabIndex = 89;
            this.btnAddTask.Text = "Aggiungi Task";
            this.btnAddTask.UseVisualStyleBackColor = true;
            this.btnAddTask.Click += new System.EventHandler(this.btnAddTask_Click);
            // 
            // lswTasks
            // 
            this.lswTasks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader15,
            this.columnHeader14,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8,
            this.columnHeader13});
            this.lswTasks.FullRowSelect = true;
            this.lswTasks.GridLines = true;
            this.lswTasks.HideSelection = false;
            this.lswTasks.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem2});
            this.lswTasks.Location = new System.Drawing.Point(7, 5);
            this.lswTasks.MultiSelect = false;
            this.lswTasks.Name = "lswTasks";
            this.lswTasks.ShowGroups = false;
            this.lswTasks.Size = new System.Drawing.Size(603, 393);
            this.lswTasks.SmallImageList = this.iml;
            this.lswTasks.TabIndex = 88;
            this.lswTasks.UseCompatibleStateImageBehavior = false;
            this.lswTasks.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "No.";
            this.columnHeader5.Width = 70;
            // 
            // columnHeader15
            // 
            this.columnHeader15.Text = "Descrizione";
            this.columnHeader15.Width = 150;
            // 
            // columnHeader14
            // 
            this.columnHeader14.Text = "Canale";
            this.columnHeader14.Width = 120;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Protocollo";
            this.columnHeader6.Width = 140;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Nodo";
            this.columnHeader7.Width = 50;
            // 
            // columnHeader8
            // 
            this.columnHeader8.Text = "Indirizzo/Registro";
            this.columnHeader8.Width = 100;
            // 
            // columnHeader13
            // 
            this.columnHeader13.Text = "Lunghezza";
            this.columnHeader13.Width = 120;
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.btnDownChannel);
            this.tabPage4.Controls.Add(this.btnUpChannel);
            this.tabPage4.Controls.Add(this.btnModifyChannel);
            this.tabPage4.Controls.Add(this.btnDeleteChannel);
            this.tabPage4.Controls.Add(this.btnAddTCPChannel);
            this.tabPage4.Controls.Add(this.btnAddSerialChannel);
            this.tabPage4.Controls.Add(this.lswChannels);
            this.tabPage4.Location = new System.Drawing.Point(4, 22);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Size = new System.Drawing.Size(715, 401);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Text = "Canali di Comunicazione";
            this.tabPage4.UseVisualStyleBackColor = true;
            // 
            // btnDownChannel
            // 
            this.btnDownChannel.Location = new System.Drawing.Point(671, 364);
            this.btnDownChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnDownChannel.Name = "btnDownChannel";
            this.btnDownChannel.Size = new System.Drawing.Size(39, 34);
            this.btnDownChannel.TabIndex = 95;
            this.btnDownChannel.Text = "GIU";
            this.btnDownChannel.UseVisualStyleBackColor = true;
            this.btnDownChannel.Click += new System.EventHandler(this.btnDownChannel_Click);
            // 
            // btnUpChannel
            // 
            this.btnUpChannel.Location = new System.Drawing.Point(615, 364);
            this.btnUpChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnUpChannel.Name = "btnUpChannel";
            this.btnUpChannel.Size = new System.Drawing.Size(39, 34);
            this.btnUpChannel.TabIndex = 94;
            this.btnUpChannel.Text = "SU";
            this.btnUpChannel.UseVisualStyleBackColor = true;
            this.btnUpChannel.Click += new System.EventHandler(this.btnUpChannel_Click);
            // 
            // btnModifyChannel
            // 
            this.btnModifyChannel.Location = new System.Drawing.Point(615, 322);
            this.btnModifyChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnModifyChannel.Name = "btnModifyChannel";
            this.btnModifyChannel.Size = new System.Drawing.Size(95, 34);
            this.btnModifyChannel.TabIndex = 93;
            this.btnModifyChannel.Text = "Modifica";
            this.btnModifyChannel.UseVisualStyleBackColor = true;
            this.btnModifyChannel.Click += new System.EventHandler(this.btnModifyChannel_Click);
            // 
            // btnDeleteChannel
            // 
            this.btnDeleteChannel.Location = new System.Drawing.Point(615, 284);
            this.btnDeleteChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnDeleteChannel.Name = "btnDeleteChannel";
            this.btnDeleteChannel.Size = new System.Drawing.Size(95, 34);
            this.btnDeleteChannel.TabIndex = 92;
            this.btnDeleteChannel.Text = "Elimina";
            this.btnDeleteChannel.UseVisualStyleBackColor = true;
            this.btnDeleteChannel.Click += new System.EventHandler(this.btnDeleteChannel_Click);
            // 
            // btnAddTCPChannel
            // 
            this.btnAddTCPChannel.Location = new System.Drawing.Point(615, 63);
            this.btnAddTCPChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddTCPChannel.Name = "btnAddTCPChannel";
            this.btnAddTCPChannel.Size = new System.Drawing.Size(95, 54);
            this.btnAddTCPChannel.TabIndex = 90;
            this.btnAddTCPChannel.Text = "Aggiungi  Canale TCP";
            this.btnAddTCPChannel.UseVisualStyleBackColor = true;
            this.btnAddTCPChannel.Click += new System.EventHandler(this.btnAddTCPChannel_Click);
            // 
            // btnAddSerialChannel
            // 
            this.btnAddSerialChannel.Location = new System.Drawing.Point(615, 5);
            this.btnAddSerialChannel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnAddSerialChannel.Name = "btnAddSerialChannel";
            this.btnAddSerialChannel.Size = new System.Drawing.Size(95, 54);
            this.btnAddSerialChannel.TabIndex = 89;
            this.btnAddSerialChannel.Text = "Aggiungi Canale Seriale";
            this.btnAddSerialChannel.UseVisualStyleBackColor = true;
            this.btnAddSerialChannel.Click += new System.EventHandler(this.btnAddSerialChannel_Click);
            // 
            // lswChannels
            // 
            this.lswChannels.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader9,
            this.columnHeader10,
            this.columnHeader11,
            this.columnHeader12});
            this.lswChannels.FullRowSelect = true;
            this.lswChannels.GridLines = true;
            this.lswChannels.HideSelection = false;
            this.lswChannels.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem3});
            this.lswChannels.Location = new System.Drawing.Point(7, 5);
            this.lswChannels.MultiSelect = false;
            this.lswChannels.Name = "lswChannels";
            this.lswChannels.ShowGroups = false;
            this.lswChannels.Size = new System.Drawing.Size(603, 393);
            this.lswChannels.SmallImageList = this.imlChannels;
            this.lswChannels.TabIndex = 88;
            this.lswChannels.UseCompatibleStateImageBehavior = false;
            this.lswChannels.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader9
            // 
            this.columnHeader9.Text = "Canale";
            this.columnHeader9.Width = 136;
            // 
            // columnHeader10
            // 
            this.columnHeader10.Text = "Nome";
            this.columnHeader10.Width = 120;
            // 
            // columnHeader11
            // 
            this.columnHeader11.Text = "Tipo";
            this.columnHeader11.Width = 120;
            // 
            // columnHeader12
            // 
            this.columnHeader12.Text = "Impostazioni";
            this.columnHeader12.Width = 200;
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
            this.btnCancel.Location = new System.Drawing.Point(96, 436);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(71, 32);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Annulla";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // chkOPCQualityMode
            // 
            this.chkOPCQualityMode.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkOPCQualityMode.Caption = "Considera qualità del dato buona solo con coidice 192, codici restanti considerati" +
    " tutti Bad";
            this.chkOPCQualityMode.Checked = false;
            this.chkOPCQualityMode.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkOPCQualityMode.ForeColor = System.Drawing.SystemColors.WindowText;
            this.chkOPCQualityMode.Location = new System.Drawing.Point(18, 372);
            this.chkOPCQualityMode.Name = "chkOPCQualityMode";
            this.chkOPCQualityMode.Size = new System.Drawing.Size(489, 14);
            this.chkOPCQualityMode.TabIndex = 121;
            this.chkOPCQualityMode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UIHistorianProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(728, 479);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.btnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIHistorianProperties";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Historian";
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabPage5.ResumeLayout(false);
            this.tabPage5.PerformLayout();
            this.tabPage2.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.tabPage4.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
