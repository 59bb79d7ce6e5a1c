/*
 * Edits one alarm in a modal dialog. The constructor copies the alarm's fields into the controls,
 * and OK writes them back into the same object; Cancel writes nothing. The condition is stored as
 * a bare name ("SET", "RESET", "QUALITY BAD") or as "NAME(params)", so it is split into the combo
 * and params box on load and joined again on save. For reserved alarms, the condition, params,
 * description, subject and browse button are locked, and OK skips writing those fields. The
 * description can be filled from the variable picker or by looking up the tag among the exported
 * items of every HMI that uses Tele.
 */
using System;
using System.Data;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.Properties;
using PLCSketch.Resources;
using System.Collections.Generic;
using SelriVo.Serialization;

namespace PLCSketch.UI
{

    /// <summary>
    /// Dialog over a single alarm object supplied by the caller; read DialogResult after ShowDialog
    /// to know whether the alarm was changed.
    /// </summary>
    public class UITeleAlarm : System.Windows.Forms.Form
    {
        // Visual Controls
        private System.ComponentModel.IContainer components;

        private TitleBar panBottom;		// bottom Panel
        protected exButton btnOK;
        protected exButton btnCancel;
        public DateTime DateTime;
        private SelectBox cmbUserLevel;
        private Label lblUpdateR;
        private Label label2;
        internal RalroVio.Controls.ExTextBox txtDescription;
        private SelectBox cmbTFilter;
        private Label label1;
        private Label label3;
        private SelectBox cmbCondition;
        private Label label4;
        internal RalroVio.Controls.ExTextBox txtItemID;
        private exButton btnBrowse;
        private Label label5;
        private Checker chkEnable;
        private Checker chkEnableEmail;
        private Checker chkEnableSMS;
        private System.Windows.Forms.HelpProvider help;
        private Checker chkResettable;
        private Checker chkNotifyAlsoReset;
        private Label label6;
        internal ExTextBox txtParams;
        internal ExTextBox txtSubject;
        internal ExTextBox txtLocation;
        private exButton btnUpdateDes;
        private Checker chkNotifyGroup;
        private Checker chkRstRequest;
        private Checker chkAckRequest;
  
        /// <summary>
        /// Alarm being edited, held by reference: btnOK_Click changes this same object, and it is
        /// the only method that writes to it.
        /// </summary>
        private Scada.Server.Alarms.Alarm m_alarm;
        public UITeleAlarm(Scada.Server.Alarms.Alarm alarm)
        {
            // Must run first, because every control used below is created inside
            // InitializeComponent.
            InitializeComponent();
            m_alarm = alarm;
            
            // Replaces the designer's Any filter: subject and description accept text, params only
            // a variable-name style input.
            txtSubject.Filter = (txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.Text);
            txtParams.Filter = RalroVio.Controls.ExTextBox.Filters.VariableName;
            txtDescription.Text = m_alarm.Description;
            txtItemID.ReadOnly = true;
            txtLocation.Text = m_alarm.Location;
            // Item keys are seconds and the captions are display text; DurationFilter is stored in
            // seconds and written back as the selected key.
            cmbTFilter.AddItem(1, "1 sec");
            cmbTFilter.AddItem(5, "5 sec");
            cmbTFilter.AddItem(10, "10 sec");
            cmbTFilter.AddItem(20, "20 sec");
            cmbTFilter.AddItem(30, "30 sec");
            cmbTFilter.AddItem(60, "1 min");
            cmbTFilter.AddItem(120, "2 min");
            cmbTFilter.AddItem(300, "5 min");
            cmbTFilter.AddItem(600, "10 min");
            cmbTFilter.AddItem(1200, "20 min");
            cmbTFilter.SelectedItem = m_alarm.DurationFilter;

            cmbUserLevel.AddItem(Scada.Server.Security.User.SecurityCategories.Admin, ResStrings.STRING_SECURITY_ADMIN);
            cmbUserLevel.AddItem(Scada.Server.Security.User.SecurityCategories.Manager, ResStrings.STRING_SECURITY_MANAGER);
            cmbUserLevel.AddItem(Scada.Server.Security.User.SecurityCategories.Supervisor, ResStrings.STRING_SECURITY_SUPERVISOR);
            cmbUserLevel.AddItem(Scada.Server.Security.User.SecurityCategories.Maintainer, ResStrings.STRING_SECURITY_MANTAINER);
            cmbUserLevel.AddItem(Scada.Server.Security.User.SecurityCategories.Guest, ResStrings.STRING_SECURITY_GUEST);
            cmbUserLevel.SelectedItem = m_alarm.NotifySecurityCategory;            

            cmbCondition.AddItem("SET", ResStrings.STRING_ALARMCONDITION_SET);
            cmbCondition.AddItem("RESET", ResStrings.STRING_ALARMCONDITION_RESET);
            cmbCondition.AddItem("QUALITY BAD", ResStrings.STRING_ALARMCONDITION_QUALITYBAD);
            cmbCondition.AddItem("VALUEGT", ResStrings.STRING_ALARMCONDITION_GREATER);
            cmbCondition.AddItem("VALUEST", ResStrings.STRING_ALARMCONDITION_SMALLER);
            // Plain conditions are selected as they are; any other value is expected in the form
            // NAME(params).
            if (m_alarm.Condition == "SET" || m_alarm.Condition == "RESET" || m_alarm.Condition == "QUALITY BAD")
            {
                cmbCondition.SelectedItem = m_alarm.Condition;
            }
            else
            {
                int p1 = m_alarm.Condition.IndexOf("(");
                int p2 = m_alarm.Condition.IndexOf(")");
                // The name must be non-empty (p1 > 0) and the params must be non-empty (p2 > p1 +
                // 1). For "VALUEGT(50)", p1 = 7 and p2 = 10, so the code selects "VALUEGT" and
                // puts "50" in the params box; "VALUEGT()" fails the test.
                if (p1 > 0 && p2 > 0 && p2 > (p1 + 1))
                {
                    cmbCondition.SelectedItem = m_alarm.Condition.Substring(0, p1);
                    txtParams.Text = m_alarm.Condition.Substring(p1 + 1, p2 - p1 - 1);
                }
                else
                {
                    // Unparseable conditions fall back to SET and leave the params box empty;
                    // pressing OK then saves "SET".
                    cmbCondition.SelectedItem = "SET";
                }
                
            }
            
            // Tag handling
            txtItemID.Text = m_alarm.Tag;
            txtSubject.Text = m_alarm.Subject;
            chkEnable.Checked = m_alarm.EnableNotify;
            chkEnableEmail.Checked = m_alarm.EmailNotify;
            chkEnableSMS.Checked = m_alarm.SMSNotify;
            chkResettable.Checked = m_alarm.Resetable;
            // Reserved alarms keep their definition; only the notification options and location
            // stay editable, matching what btnOK_Click writes.
            if (m_alarm.ReservedAlarm)
            {
                cmbCondition.Enabled = false;
                txtParams.ReadOnly = true;
                txtDescription.ReadOnly = true;
                txtSubject.ReadOnly = true;
                btnBrowse.Enabled = false;
            }
            chkNotifyAlsoReset.Checked = m_alarm.NotifyReset;
            chkNotifyGroup.Checked = m_alarm.NotifyGroup;
            chkAckRequest.Checked = m_alarm.AckTextRequest;
            chkRstRequest.Checked = m_alarm.RstTextRequest;
        }

        #region Windows Form Designer generated code

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITeleAlarm));
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.cmbUserLevel = new RalroVio.Controls.SelectBox();
            this.lblUpdateR = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtDescription = new RalroVio.Controls.ExTextBox();
            this.cmbTFilter = new RalroVio.Controls.SelectBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbCondition = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtItemID = new RalroVio.Controls.ExTextBox();
            this.txtParams = new RalroVio.Controls.ExTextBox();
            this.btnBrowse = new RalroVio.Controls.exButton();
            this.txtSubject = new RalroVio.Controls.ExTextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.chkEnable = new RalroVio.Controls.Checker();
            this.chkEnableEmail = new RalroVio.Controls.Checker();
            this.chkEnableSMS = new RalroVio.Controls.Checker();
            this.help = new System.Windows.Forms.HelpProvider();
            this.chkResettable = new RalroVio.Controls.Checker();
            this.chkNotifyAlsoReset = new RalroVio.Controls.Checker();
            this.label6 = new System.Windows.Forms.Label();
            this.txtLocation = new RalroVio.Controls.ExTextBox();
            this.btnUpdateDes = new RalroVio.Controls.exButton();
            this.chkAckRequest = new RalroVio.Controls.Checker();
            this.chkNotifyGroup = new RalroVio.Controls.Checker();
            this.chkRstRequest = new RalroVio.Controls.Checker();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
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
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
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
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = null;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // cmbUserLevel
            // 
            this.cmbUserLevel.BackBorderColor = System.Drawing.Color.Black;
            this.cmbUserLevel.BackColor = System.Drawing.SystemColors.Window;
            this.cmbUserLevel.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbUserLevel.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbUserLevel.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbUserLevel.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbUserLevel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbUserLevel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbUserLevel.DrawBorder = true;
            this.cmbUserLevel.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbUserLevel, "cmbUserLevel");
            this.cmbUserLevel.MaxItems = 8;
            this.cmbUserLevel.Name = "cmbUserLevel";
            this.cmbUserLevel.Radius = 0;
            this.cmbUserLevel.SelectedIndex = -1;
            this.cmbUserLevel.SelectedItem = null;
            // 
            // lblUpdateR
            // 
            resources.ApplyResources(this.lblUpdateR, "lblUpdateR");
            this.lblUpdateR.Name = "lblUpdateR";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txtDescription
            // 
            this.txtDescription.AcceptsTab = true;
            this.txtDescription.BackColor = System.Drawing.SystemColors.Window;
            this.txtDescription.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtDescription.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDescription, "txtDescription");
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.TabStop = false;
            this.txtDescription.Value = "";
            // 
            // cmbTFilter
            // 
            this.cmbTFilter.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTFilter.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTFilter.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbTFilter.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbTFilter.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTFilter.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTFilter.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbTFilter.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbTFilter.DrawBorder = true;
            this.cmbTFilter.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTFilter, "cmbTFilter");
            this.cmbTFilter.MaxItems = 8;
            this.cmbTFilter.Name = "cmbTFilter";
            this.cmbTFilter.Radius = 0;
            this.cmbTFilter.SelectedIndex = -1;
            this.cmbTFilter.SelectedItem = null;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // cmbCondition
            // 
            this.cmbCondition.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCondition.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCondition.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbCondition.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbCondition.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCondition.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCondition.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbCondition.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbCondition.DrawBorder = true;
            this.cmbCondition.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbCondition, "cmbCondition");
            this.cmbCondition.MaxItems = 8;
            this.cmbCondition.Name = "cmbCondition";
            this.cmbCondition.Radius = 0;
            this.cmbCondition.SelectedIndex = -1;
            this.cmbCondition.SelectedItem = null;
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // txtItemID
            // 
            this.txtItemID.AcceptsTab = true;
            this.txtItemID.BackColor = System.Drawing.SystemColors.Window;
            this.txtItemID.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtItemID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtItemID.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtItemID.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtItemID, "txtItemID");
            this.txtItemID.Name = "txtItemID";
            this.txtItemID.ReadOnly = true;
            this.txtItemID.TabStop = false;
            this.txtItemID.Value = "";
            // 
            // txtParams
            // 
            this.txtParams.AcceptsTab = true;
            this.txtParams.BackColor = System.Drawing.SystemColors.Window;
            this.txtParams.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtParams.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtParams.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtParams.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtParams, "txtParams");
            this.txtParams.Name = "txtParams";
            this.txtParams.TabStop = false;
            this.txtParams.Value = "";
            // 
            // btnBrowse
            // 
            this.btnBrowse.BackColor = System.Drawing.SystemColors.Window;
            this.btnBrowse.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnBrowse.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnBrowse.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnBrowse.Caption = "...";
            this.btnBrowse.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnBrowse.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnBrowse.ForeColor = System.Drawing.Color.White;
            this.btnBrowse.Image = null;
            resources.ApplyResources(this.btnBrowse, "btnBrowse");
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Radius = 3;
            this.btnBrowse.TrasparentColor = System.Drawing.Color.Purple;
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // txtSubject
            // 
            this.txtSubject.AcceptsTab = true;
            this.txtSubject.BackColor = System.Drawing.SystemColors.Window;
            this.txtSubject.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtSubject.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSubject.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtSubject.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtSubject, "txtSubject");
            this.txtSubject.Name = "txtSubject";
            this.txtSubject.TabStop = false;
            this.txtSubject.Value = "";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // chkEnable
            // 
            this.chkEnable.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkEnable.Caption = "Abilita la rilevazione dell\'allarme";
            this.chkEnable.Checked = false;
            this.chkEnable.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkEnable.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkEnable, "chkEnable");
            this.chkEnable.Name = "chkEnable";
            this.chkEnable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkEnableEmail
            // 
            this.chkEnableEmail.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkEnableEmail.Caption = "Notifica per Email";
            this.chkEnableEmail.Checked = false;
            this.chkEnableEmail.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkEnableEmail.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkEnableEmail, "chkEnableEmail");
            this.chkEnableEmail.Name = "chkEnableEmail";
            this.chkEnableEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkEnableSMS
            // 
            this.chkEnableSMS.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkEnableSMS.Caption = "Notifica per SMS";
            this.chkEnableSMS.Checked = false;
            this.chkEnableSMS.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkEnableSMS.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkEnableSMS, "chkEnableSMS");
            this.chkEnableSMS.Name = "chkEnableSMS";
            this.chkEnableSMS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // chkResettable
            // 
            this.chkResettable.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkResettable.Caption = "Abilita il reset allarme";
            this.chkResettable.Checked = false;
            this.chkResettable.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkResettable.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkResettable, "chkResettable");
            this.chkResettable.Name = "chkResettable";
            this.help.SetShowHelp(this.chkResettable, ((bool)(resources.GetObject("chkResettable.ShowHelp"))));
            this.chkResettable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNotifyAlsoReset
            // 
            this.chkNotifyAlsoReset.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkNotifyAlsoReset.Caption = "Notifica anche il Rientro (solo email)";
            this.chkNotifyAlsoReset.Checked = false;
            this.chkNotifyAlsoReset.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNotifyAlsoReset.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNotifyAlsoReset, "chkNotifyAlsoReset");
            this.chkNotifyAlsoReset.Name = "chkNotifyAlsoReset";
            this.help.SetShowHelp(this.chkNotifyAlsoReset, ((bool)(resources.GetObject("chkNotifyAlsoReset.ShowHelp"))));
            this.chkNotifyAlsoReset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // txtLocation
            // 
            this.txtLocation.AcceptsTab = true;
            this.txtLocation.BackColor = System.Drawing.SystemColors.Window;
            this.txtLocation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtLocation.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtLocation.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtLocation, "txtLocation");
            this.txtLocation.Name = "txtLocation";
            this.help.SetShowHelp(this.txtLocation, ((bool)(resources.GetObject("txtLocation.ShowHelp"))));
            this.txtLocation.TabStop = false;
            this.txtLocation.Value = "";
            // 
            // btnUpdateDes
            // 
            this.btnUpdateDes.BackColor = System.Drawing.SystemColors.Window;
            this.btnUpdateDes.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnUpdateDes.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnUpdateDes.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnUpdateDes.Caption = "<--";
            this.btnUpdateDes.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnUpdateDes.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnUpdateDes.ForeColor = System.Drawing.Color.White;
            this.btnUpdateDes.Image = null;
            resources.ApplyResources(this.btnUpdateDes, "btnUpdateDes");
            this.btnUpdateDes.Name = "btnUpdateDes";
            this.btnUpdateDes.Radius = 3;
            this.help.SetShowHelp(this.btnUpdateDes, ((bool)(resources.GetObject("btnUpdateDes.ShowHelp"))));
            this.btnUpdateDes.TrasparentColor = System.Drawing.Color.Purple;
            this.btnUpdateDes.Click += new System.EventHandler(this.BtnUpdateDes_Click);
            // 
            // chkAckRequest
            // 
            this.chkAckRequest.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkAckRequest.Caption = "Richiedi commento utente in acquisizione";
            this.chkAckRequest.Checked = false;
            this.chkAckRequest.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkAckRequest.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkAckRequest, "chkAckRequest");
            this.chkAckRequest.Name = "chkAckRequest";
            this.help.SetShowHelp(this.chkAckRequest, ((bool)(resources.GetObject("chkAckRequest.ShowHelp"))));
            this.chkAckRequest.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkNotifyGroup
            // 
            this.chkNotifyGroup.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkNotifyGroup.Caption = "Notifica cumulativa";
            this.chkNotifyGroup.Checked = false;
            this.chkNotifyGroup.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkNotifyGroup.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkNotifyGroup, "chkNotifyGroup");
            this.chkNotifyGroup.Name = "chkNotifyGroup";
            this.help.SetShowHelp(this.chkNotifyGroup, ((bool)(resources.GetObject("chkNotifyGroup.ShowHelp"))));
            this.chkNotifyGroup.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkRstRequest
            // 
            this.chkRstRequest.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkRstRequest.Caption = "Richiedi commento utente al reset";
            this.chkRstRequest.Checked = false;
            this.chkRstRequest.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkRstRequest.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkRstRequest, "chkRstRequest");
            this.chkRstRequest.Name = "chkRstRequest";
            this.help.SetShowHelp(this.chkRstRequest, ((bool)(resources.GetObject("chkRstRequest.ShowHelp"))));
            this.chkRstRequest.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UITeleAlarm
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.chkAckRequest);
            this.Controls.Add(this.chkNotifyGroup);
            this.Controls.Add(this.chkRstRequest);
            this.Controls.Add(this.btnUpdateDes);
            this.Controls.Add(this.txtLocation);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.chkNotifyAlsoReset);
            this.Controls.Add(this.chkResettable);
            this.Controls.Add(this.chkEnableSMS);
            this.Controls.Add(this.chkEnableEmail);
            this.Controls.Add(this.chkEnable);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtSubject);
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.txtParams);
            this.Controls.Add(this.txtItemID);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbCondition);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbTFilter);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbUserLevel);
            this.Controls.Add(this.lblUpdateR);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UITeleAlarm";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion        

        /// <summary>
        /// Copies the controls back into m_alarm and closes the dialog with OK.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {

            // Skipping these writes keeps the locked fields of a reserved alarm exactly as they
            // were loaded.
            if (m_alarm.ReservedAlarm == false)
            {
                m_alarm.Description = txtDescription.Text;
                // The bare name is stored first and then tested; conditions with parameters are
                // rebuilt, e.g. "VALUEST" with params "3.5" becomes "VALUEST(3.5)".
                m_alarm.Condition = (string)cmbCondition.SelectedItem;
                // Update alarm condition
                if (m_alarm.Condition == "SET" || m_alarm.Condition == "RESET" || m_alarm.Condition == "QUALITY BAD")
                {
                    m_alarm.Condition = (string)cmbCondition.SelectedItem;
                }
                else
                {
                    m_alarm.Condition = (string)cmbCondition.SelectedItem + "(" + txtParams.Text + ")";
                }

                m_alarm.Tag = txtItemID.Text;
                m_alarm.Subject = txtSubject.Text;
            }
            m_alarm.NotifyReset = chkNotifyAlsoReset.Checked;
            m_alarm.Location = txtLocation.Text;
            m_alarm.EnableNotify = chkEnable.Checked;
            m_alarm.EmailNotify = chkEnableEmail.Checked;
            m_alarm.SMSNotify = chkEnableSMS.Checked;
            // One combo drives both categories, so the notify and read levels always end up equal.
            m_alarm.NotifySecurityCategory = m_alarm.ReadSecurityCategory = (Scada.Server.Security.User.SecurityCategories)cmbUserLevel.SelectedItem;
            // The selected key is a number of seconds, e.g. the "2 min" item stores 120.
            m_alarm.DurationFilter = (int)cmbTFilter.SelectedItem;
            m_alarm.Resetable = chkResettable.Checked;
            m_alarm.NotifyGroup = chkNotifyGroup.Checked;
            m_alarm.AckTextRequest = chkAckRequest.Checked;
            m_alarm.RstTextRequest = chkRstRequest.Checked;
            // Setting DialogResult on a modal form closes it and returns OK to the caller of
            // ShowDialog.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;

        }

        private void btnCancel_Click(object sender, EventArgs e)
        {

            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;

        }

        /// <summary>
        /// Picks a variable. Its OPC path always replaces the tag, but its remark replaces the
        /// description only when it is non-empty.
        /// </summary>
        private void btnBrowse_Click(object sender, EventArgs e)
        {
            UISelectVariable uiSelect = new UISelectVariable();

            if (uiSelect.ShowDialog(this) == DialogResult.OK)
            {
                if (uiSelect.SelectedNode.Remark != "")
                {
                    txtDescription.Text = uiSelect.SelectedNode.Remark;
                }
                txtItemID.Text = uiSelect.OPCPath;
            }
        }

        /// <summary>
        /// Looks the current tag up among all exported Tele items; if the tag is not found, the
        /// description is left unchanged.
        /// </summary>
        private void BtnUpdateDes_Click(object sender, EventArgs e)
        {
            string tag = txtItemID.Text;
            // The dictionary is rebuilt on every click, so it reflects the project as it is now.
            Dictionary<string, OPCItemElement> flattags = GetFlatTeleItems();
            if (flattags.ContainsKey(tag))
            {
                txtDescription.Text = flattags[tag].Description;
            }
        }

        /// <summary>
        /// Builds a map from OPC path to item element across every HMI whose UseTele is set; each
        /// device's name serves as the server part of the path.
        /// </summary>
        private Dictionary<string, OPCItemElement> GetFlatTeleItems()
        {
            Dictionary<string, OPCItemElement> items = new Dictionary<string, OPCItemElement>();
            foreach (HMI aDevice in App.CurrentProject.HMIs)
            {
                if (aDevice.UseTele)
                {
                    GetFlatTeleItemsRecursive(ref items, aDevice.Root.Nodes, ref aDevice.Name);
                }
            }
            return items;
        }

        /// <summary>
        /// Walks a node tree depth-first. Nodes not marked Export are skipped along with their
        /// whole subtree.
        /// </summary>
        private void GetFlatTeleItemsRecursive(ref Dictionary<string, OPCItemElement> items, ArrayList nodes, ref string opcserver)
        {
            foreach (HMINode aNode in nodes)
            {
                if (aNode.Export)
                {
                    // Groups are recursed into before being added, so a group's children enter the
                    // map ahead of the group; the group entry carries no description.
                    if (aNode is HMINodeGroup)
                    {
                        OPCItemElement item = new OPCItemElement();
                        item.GroupNode = true;
                        item.ItemID = aNode.OPCPath(opcserver);
                        GetFlatTeleItemsRecursive(ref items, (aNode as HMINodeGroup).Nodes, ref opcserver);
                        string opcPath = item.ItemID;
                        try
                        {
                            // Dictionary.Add throws on an existing key; the catch reports the
                            // duplicate path and keeps the first entry.
                            items.Add(opcPath, item);
                        }
                        catch
                        {
                            System.Windows.Forms.MessageBox.Show(String.Format(PLCSketch.Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, opcPath),
                            PLCSketch.Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                        }
                    }
                    else
                    {
                        // Leaf nodes with an empty Xaml are left out of the map.
                        if (aNode.Xaml != "")
                        {
                            OPCItemElement item = new OPCItemElement();
                            // FillOPCItemElement runs first; ItemID and Description are then set
                            // afterwards, so these two assignments take precedence over whatever
                            // the fill placed there.
                            aNode.FillOPCItemElement(ref item);
                            item.ItemID = aNode.OPCPath(opcserver);
                            item.Description = aNode.Remark;
                            string opcPath = aNode.OPCPath(opcserver);
                            try
                            {                                
                                items.Add(opcPath, item);
                            }
                            catch
                            {
                                System.Windows.Forms.MessageBox.Show(String.Format(PLCSketch.Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, opcPath),
                                PLCSketch.Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                            }

                        }
                    }
                }
            }
        }
    }
}
