/*
 * Runs a dialog for picking a date and time in six two-digit numeric fields that tick forward once
 * a second from the current local time. The constructor loads DateTime.Now into the fields and
 * m_now, then starts the timer. Each tick adds a second to m_now and rewrites the fields that are
 * not being edited. When a field loses focus, m_now is rebuilt from all six fields. OK builds the
 * public DateTime from the fields.
 */
namespace PLCSketch.UI {
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>
    /// Form di impostazione dell'orologio del PLC
    /// </summary>
    public class UISetClock : Form {
        private IContainer components;
        private Label lblRename;
        private TitleBar panBottom;
        protected exButton btnOK;
        protected exButton btnCancel;
        private NumericLinkText txtDD;
        private NumericLinkText txtMM;
        private NumericLinkText txtYY;
        private Label label1;
        private Label label2;
        private Label label3;
        private Label label4;
        private NumericLinkText txtss;
        private NumericLinkText txtMin;
        private NumericLinkText txtHH;
        private Label label5;
        private PLC m_plc;
        private Timer tmr;

        /// <summary>
        /// Data e ora scelte
        /// </summary>
        public DateTime DateTime;
        /// <summary>
        /// Running clock that the timer advances and the fields mirror; it is replaced from the
        /// fields on each LostFocus.
        /// </summary>
        private DateTime m_now;

        /// <summary>
        /// Costruttore
        /// </summary>
        public UISetClock(PLC plc) {
            InitializeComponent();
            this.m_plc = plc;

            // Impostare le connessioni delle caselle dei campi di testo
            this.txtDD.RigthControl = this.txtMM;
            this.txtMM.RigthControl = this.txtYY;
            this.txtYY.RigthControl = this.txtHH;
            this.txtHH.RigthControl = this.txtMin;
            this.txtMin.RigthControl = this.txtss;
            this.txtss.LeftControl = this.txtMin;
            this.txtMin.LeftControl = this.txtHH;
            this.txtHH.LeftControl = this.txtYY;
            this.txtYY.LeftControl = this.txtMM;
            this.txtMM.LeftControl = this.txtDD;

            // Impostare i valori iniziali per data e ora
            DateTime a = DateTime.Now;
            this.m_now = a;
            this.txtDD.Value = a.Day;
            this.txtMM.Value = a.Month;
            // Only the last two digits are shown and the handlers add 2000 back, so 2024 shows as
            // 24 and reads back as 2024.
            this.txtYY.Value = a.Year % 100;
            this.txtHH.Value = a.Hour;
            this.txtMin.Value = a.Minute;
            this.txtss.Value = a.Second;
            this.txtDD.LostFocus += txt_LostFocus;
            this.txtMM.LostFocus += txt_LostFocus;
            this.txtYY.LostFocus += txt_LostFocus;
            this.txtHH.LostFocus += txt_LostFocus;
            this.txtMin.LostFocus += txt_LostFocus;
            this.txtss.LostFocus += txt_LostFocus;
            tmr.Start();
        }

        private void txt_LostFocus(object sender, EventArgs e) {
            // Stopping and restarting the timer also restarts its one-second interval from the
            // moment of the edit.
            this.tmr.Stop();
            try {
                // If the fields form no real date, such as day 31 in month 2, the exception is
                // ignored and m_now keeps its old value, so the next tick overwrites the unfocused
                // fields with it.
                this.m_now = new DateTime((int)(this.txtYY.Value + 2000L), (int)this.txtMM.Value, (int)this.txtDD.Value, (int)this.txtHH.Value, (int)this.txtMin.Value, (int)this.txtss.Value, 0
                    , DateTimeKind.Local
                    );
            } catch (ArgumentOutOfRangeException) {
            }
            this.tmr.Start();
        }


        /// <summary>
        /// Liberare le risorse in uso.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Generato dalla finestra del "Windows Form Designer"

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione, non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISetClock));
            this.lblRename = new System.Windows.Forms.Label();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.txtDD = new RalroVio.Controls.NumericLinkText();
            this.txtMM = new RalroVio.Controls.NumericLinkText();
            this.txtYY = new RalroVio.Controls.NumericLinkText();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtss = new RalroVio.Controls.NumericLinkText();
            this.txtMin = new RalroVio.Controls.NumericLinkText();
            this.txtHH = new RalroVio.Controls.NumericLinkText();
            this.label5 = new System.Windows.Forms.Label();
            this.tmr = new System.Windows.Forms.Timer(this.components);
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblRename
            // 
            resources.ApplyResources(this.lblRename, "lblRename");
            this.lblRename.Name = "lblRename";
            // 
            // panBottom
            // 
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "OK";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = global::PLCSketch.Properties.Resources.check;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // txtDD
            // 
            this.txtDD.Digits = 2;
            this.txtDD.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtDD, "txtDD");
            this.txtDD.MaxValue = ((long)(39));
            this.txtDD.MinValue = ((long)(1));
            this.txtDD.Name = "txtDD";
            this.txtDD.Value = ((long)(1));
            // 
            // txtMM
            // 
            this.txtMM.Digits = 2;
            this.txtMM.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtMM, "txtMM");
            this.txtMM.MaxValue = ((long)(19));
            this.txtMM.MinValue = ((long)(1));
            this.txtMM.Name = "txtMM";
            this.txtMM.Value = ((long)(1));
            // 
            // txtYY
            // 
            this.txtYY.Digits = 2;
            this.txtYY.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtYY, "txtYY");
            this.txtYY.MaxValue = ((long)(99));
            this.txtYY.MinValue = ((long)(0));
            this.txtYY.Name = "txtYY";
            this.txtYY.Value = ((long)(1));
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // txtss
            // 
            this.txtss.Digits = 2;
            this.txtss.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtss, "txtss");
            this.txtss.MaxValue = ((long)(59));
            this.txtss.MinValue = ((long)(0));
            this.txtss.Name = "txtss";
            this.txtss.Value = ((long)(1));
            // 
            // txtMin
            // 
            this.txtMin.Digits = 2;
            this.txtMin.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtMin, "txtMin");
            this.txtMin.MaxValue = ((long)(59));
            this.txtMin.MinValue = ((long)(0));
            this.txtMin.Name = "txtMin";
            this.txtMin.Value = ((long)(1));
            // 
            // txtHH
            // 
            this.txtHH.Digits = 2;
            this.txtHH.Filter = RalroVio.Controls.NumericLinkText.AcceptFilter.Interi;
            resources.ApplyResources(this.txtHH, "txtHH");
            this.txtHH.MaxValue = ((long)(29));
            this.txtHH.MinValue = ((long)(0));
            this.txtHH.Name = "txtHH";
            this.txtHH.Value = ((long)(1));
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // tmr
            // 
            this.tmr.Interval = 1000;
            this.tmr.Tick += new System.EventHandler(this.tmr_Tick);
            // 
            // UISetClock
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.txtss);
            this.Controls.Add(this.txtMin);
            this.Controls.Add(this.txtHH);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtYY);
            this.Controls.Add(this.txtMM);
            this.Controls.Add(this.txtDD);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lblRename);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISetClock";
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void btnOK_Click(object sender, EventArgs e) {
            try {
                // Same conversion as txt_LostFocus: DD 29, MM 2, YY 24 gives 29 February 2024,
                // while YY 23 throws.
                this.DateTime = new DateTime((int)(this.txtYY.Value + 2000L), (int)this.txtMM.Value, (int)this.txtDD.Value, (int)this.txtHH.Value, (int)this.txtMin.Value, (int)this.txtss.Value, 0
                    , DateTimeKind.Local
                    );
                this.DialogResult = DialogResult.OK;
            } catch {
                // Any failure sets Abort instead of OK and leaves DateTime unchanged, so callers
                // must check the result before reading it.
                this.DialogResult = DialogResult.Abort;
            }
        }

        private void btnCancel_Click(object sender, EventArgs e) {
            // Cancel returns the system time at the click, not the edited fields.
            this.DateTime = System.DateTime.Now;
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Fa avanzare l'orologio di un secondo e aggiorna i campi non in modifica
        /// </summary>
        private void tmr_Tick(object sender, EventArgs e) {
            // AddSeconds carries into minutes, hours, days and years, so 31/12/24 23:59:59 becomes
            // 01/01/25 00:00:00.
            this.m_now = this.m_now.AddSeconds(1.0);
            // A focused field is skipped so typing is not overwritten, and so is a field whose Tag
            // is set.
            if (!this.txtDD.Focused && (this.txtDD.Tag == null)) {
                this.txtDD.Value = this.m_now.Day;
            }
            if (!this.txtMM.Focused && (this.txtMM.Tag == null)) {
                this.txtMM.Value = this.m_now.Month;
            }
            if (!this.txtYY.Focused && (this.txtYY.Tag == null)) {
                this.txtYY.Value = this.m_now.Year % 100;
            }
            if (!this.txtHH.Focused && (this.txtHH.Tag == null)) {
                this.txtHH.Value = this.m_now.Hour;
            }
            if (!this.txtMin.Focused && (this.txtMin.Tag == null)) {
                this.txtMin.Value = this.m_now.Minute;
            }
            if (!this.txtss.Focused && (this.txtss.Tag == null)) {
                this.txtss.Value = this.m_now.Second;
            }
        }
    }
}
