/*
 * Dialog that edits one Variable's display settings, chosen by its pin type. The constructor
 * copies the variable's values into text boxes and shows either the analog panel (limits,
 * deadband, digits, formulas, unit) or the digital panel (texts for zero and one), resizing the
 * form to fit. On OK the same type test picks which boxes are written back into the variable
 * object in place. Cancel only closes the dialog, and the default button only refills the min and
 * max boxes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace PLCSketch.UI
{
	public class UIEUVariable : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components=null;
		private System.Windows.Forms.Label lblUIEUVariable;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		internal RalroVio.Controls.ExTextBox txtFormula;
		private System.Windows.Forms.Label label2;
		internal RalroVio.Controls.ExTextBox txtInvFormula;
		internal RalroVio.Controls.ExTextBox txtEU;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Panel panAnalog;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Panel panDigital;
		internal RalroVio.Controls.ExTextBox txtZero;
		internal RalroVio.Controls.ExTextBox txtOne;
		internal RalroVio.Controls.ExTextBox txtMin;
		private System.Windows.Forms.Label label9;
		internal RalroVio.Controls.ExTextBox txtMax;
		private System.Windows.Forms.Label label10;
		internal RalroVio.Controls.ExTextBox txtDeadBand;
		private System.Windows.Forms.Label label12;
		internal RalroVio.Controls.ExTextBox txtDigits;
		/// <summary>
		/// Caller's object, edited directly by btnOK_Click, so the caller sees the changes without
		/// reading any box.
		/// </summary>
		private Variable m_variable;
		private System.Windows.Forms.Label lblDeadBand;
		public System.Windows.Forms.HelpProvider help;
		private RalroVio.Controls.exButton btnDefaultMinMax;
		private System.Windows.Forms.Label lblInvFormula;
		
		public UIEUVariable(Variable variable)
		{			
			// Must run first: it creates the controls used below and sets every filter to NONE,
			// which the lines below then replace.
			InitializeComponent();
			
			m_variable=variable;
			
			// Every type other than BOOLEAN takes the analog path; btnOK_Click repeats this test,
			// so both must stay in step.
			if(m_variable.Type!=RalroVio.Controls.Pin.Types.BOOLEAN)
			{
				btnDefaultMinMax.Visible=true;
				panDigital.Visible=false;
	
				txtMin.Filter=RalroVio.Controls.ExTextBox.Filters.Double;
				txtMin.Value=m_variable.MinValue;
				
				txtMax.Filter=RalroVio.Controls.ExTextBox.Filters.Double;
				txtMax.Value=m_variable.MaxValue;
				
				txtDeadBand.Filter=RalroVio.Controls.ExTextBox.Filters.DoublePositive;
				txtDeadBand.Value=m_variable.Deadband;
				
				txtDigits.Filter=RalroVio.Controls.ExTextBox.Filters.UShort;
				txtDigits.Value=m_variable.Digits;
				
				txtFormula.Filter=RalroVio.Controls.ExTextBox.Filters.Code;
				txtFormula.Text=m_variable.Formula;
				
				txtInvFormula.Filter=RalroVio.Controls.ExTextBox.Filters.Code;
				txtInvFormula.Text=m_variable.InvFormula;
				
				txtEU.Filter=RalroVio.Controls.ExTextBox.Filters.NONE;
				txtEU.Text=m_variable.EU;
				
				// Form heights are set in code rather than by the designer, so resizing either
				// panel means changing 220 or 160 too.
				this.Height=220;
			}
			else
			{
				btnDefaultMinMax.Visible=false;
				panAnalog.Visible=false;
				
				// Moves the digital panel near the top-left corner so it stays inside the shorter
				// 160 height.
				panDigital.Location=new Point(4,8);
				
				txtZero.Filter=RalroVio.Controls.ExTextBox.Filters.Allname;
				txtOne.Filter=RalroVio.Controls.ExTextBox.Filters.Allname;
				
				txtZero.Text=m_variable.ZeroText;
				txtOne.Text=m_variable.OneText;
				
				this.Height=160;
			}
		}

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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIEUVariable));
			this.lblUIEUVariable = new System.Windows.Forms.Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.txtFormula = new RalroVio.Controls.ExTextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtInvFormula = new RalroVio.Controls.ExTextBox();
			this.lblInvFormula = new System.Windows.Forms.Label();
			this.panAnalog = new System.Windows.Forms.Panel();
			this.txtDigits = new RalroVio.Controls.ExTextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.txtDeadBand = new RalroVio.Controls.ExTextBox();
			this.lblDeadBand = new System.Windows.Forms.Label();
			this.txtMax = new RalroVio.Controls.ExTextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.txtMin = new RalroVio.Controls.ExTextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.txtEU = new RalroVio.Controls.ExTextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.panDigital = new System.Windows.Forms.Panel();
			this.label8 = new System.Windows.Forms.Label();
			this.txtOne = new RalroVio.Controls.ExTextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtZero = new RalroVio.Controls.ExTextBox();
			this.help = new System.Windows.Forms.HelpProvider();
			this.btnDefaultMinMax = new RalroVio.Controls.exButton();
			this.panBottom.SuspendLayout();
			this.panAnalog.SuspendLayout();
			this.panDigital.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblUIEUVariable
			// 
			resources.ApplyResources(this.lblUIEUVariable, "lblUIEUVariable");
			this.lblUIEUVariable.Name = "lblUIEUVariable";
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnDefaultMinMax);
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// txtFormula
			// 
			this.txtFormula.AcceptsTab = true;
			this.txtFormula.BackColor = System.Drawing.SystemColors.Window;
			this.txtFormula.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtFormula.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtFormula.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtFormula, "txtFormula");
			this.txtFormula.Name = "txtFormula";
			this.txtFormula.TabStop = false;
			this.txtFormula.Value = "";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// txtInvFormula
			// 
			this.txtInvFormula.AcceptsTab = true;
			this.txtInvFormula.BackColor = System.Drawing.SystemColors.Window;
			this.txtInvFormula.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtInvFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtInvFormula.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtInvFormula.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtInvFormula, "txtInvFormula");
			this.txtInvFormula.Name = "txtInvFormula";
			this.txtInvFormula.TabStop = false;
			this.txtInvFormula.Value = "";
			// 
			// lblInvFormula
			// 
			resources.ApplyResources(this.lblInvFormula, "lblInvFormula");
			this.lblInvFormula.Name = "lblInvFormula";
			// 
			// panAnalog
			// 
			this.panAnalog.Controls.Add(this.txtDigits);
			this.panAnalog.Controls.Add(this.label12);
			this.panAnalog.Controls.Add(this.txtDeadBand);
			this.panAnalog.Controls.Add(this.lblDeadBand);
			this.panAnalog.Controls.Add(this.txtMax);
			this.panAnalog.Controls.Add(this.label10);
			this.panAnalog.Controls.Add(this.txtMin);
			this.panAnalog.Controls.Add(this.label9);
			this.panAnalog.Controls.Add(this.label6);
			this.panAnalog.Controls.Add(this.txtEU);
			this.panAnalog.Controls.Add(this.txtInvFormula);
			this.panAnalog.Controls.Add(this.lblInvFormula);
			this.panAnalog.Controls.Add(this.txtFormula);
			this.panAnalog.Controls.Add(this.label2);
			resources.ApplyResources(this.panAnalog, "panAnalog");
			this.panAnalog.Name = "panAnalog";
			// 
			// txtDigits
			// 
			this.txtDigits.AcceptsTab = true;
			this.txtDigits.BackColor = System.Drawing.SystemColors.Window;
			this.txtDigits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDigits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDigits.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtDigits.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDigits, "txtDigits");
			this.txtDigits.Name = "txtDigits";
			this.txtDigits.TabStop = false;
			this.txtDigits.Value = "";
			// 
			// label12
			// 
			resources.ApplyResources(this.label12, "label12");
			this.label12.Name = "label12";
			// 
			// txtDeadBand
			// 
			this.txtDeadBand.AcceptsTab = true;
			this.txtDeadBand.BackColor = System.Drawing.SystemColors.Window;
			this.txtDeadBand.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDeadBand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDeadBand.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtDeadBand.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDeadBand, "txtDeadBand");
			this.txtDeadBand.Name = "txtDeadBand";
			this.txtDeadBand.TabStop = false;
			this.txtDeadBand.Value = "";
			// 
			// lblDeadBand
			// 
			resources.ApplyResources(this.lblDeadBand, "lblDeadBand");
			this.lblDeadBand.Name = "lblDeadBand";
			// 
			// txtMax
			// 
			this.txtMax.AcceptsTab = true;
			this.txtMax.BackColor = System.Drawing.SystemColors.Window;
			this.txtMax.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMax.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtMax.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtMax, "txtMax");
			this.txtMax.Name = "txtMax";
			this.txtMax.TabStop = false;
			this.txtMax.Value = "";
			// 
			// label10
			// 
			resources.ApplyResources(this.label10, "label10");
			this.label10.Name = "label10";
			// 
			// txtMin
			// 
			this.txtMin.AcceptsTab = true;
			this.txtMin.BackColor = System.Drawing.SystemColors.Window;
			this.txtMin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMin.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtMin.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtMin, "txtMin");
			this.txtMin.Name = "txtMin";
			this.txtMin.TabStop = false;
			this.txtMin.Value = "";
			// 
			// label9
			// 
			resources.ApplyResources(this.label9, "label9");
			this.label9.Name = "label9";
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			// 
			// txtEU
			// 
			this.txtEU.AcceptsTab = true;
			this.txtEU.BackColor = System.Drawing.SystemColors.Window;
			this.txtEU.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtEU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtEU.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtEU.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtEU, "txtEU");
			this.txtEU.Name = "txtEU";
			this.txtEU.TabStop = false;
			this.txtEU.Value = "";
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// panDigital
			// 
			this.panDigital.Controls.Add(this.label8);
			this.panDigital.Controls.Add(this.txtOne);
			this.panDigital.Controls.Add(this.label7);
			this.panDigital.Controls.Add(this.txtZero);
			resources.ApplyResources(this.panDigital, "panDigital");
			this.panDigital.Name = "panDigital";
			// 
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
			// 
			// txtOne
			// 
			this.txtOne.AcceptsTab = true;
			this.txtOne.BackColor = System.Drawing.SystemColors.Window;
			this.txtOne.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtOne.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtOne.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtOne.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtOne, "txtOne");
			this.txtOne.Name = "txtOne";
			this.txtOne.TabStop = false;
			this.txtOne.Value = "";
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			// 
			// txtZero
			// 
			this.txtZero.AcceptsTab = true;
			this.txtZero.BackColor = System.Drawing.SystemColors.Window;
			this.txtZero.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtZero.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtZero.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtZero.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtZero, "txtZero");
			this.txtZero.Name = "txtZero";
			this.txtZero.TabStop = false;
			this.txtZero.Value = "";
			// 
			// help
			// 
			resources.ApplyResources(this.help, "help");
			// 
			// btnDefaultMinMax
			// 
			this.btnDefaultMinMax.BackColor = System.Drawing.SystemColors.Window;
			this.btnDefaultMinMax.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnDefaultMinMax.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.btnDefaultMinMax.ButtonStartColor = System.Drawing.Color.DarkBlue;
			this.btnDefaultMinMax.Caption = "Default Min Max";
			this.btnDefaultMinMax.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDefaultMinMax.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnDefaultMinMax.ForeColor = System.Drawing.Color.White;
			this.btnDefaultMinMax.Image = null;
			resources.ApplyResources(this.btnDefaultMinMax, "btnDefaultMinMax");
			this.btnDefaultMinMax.Name = "btnDefaultMinMax";
			this.btnDefaultMinMax.Radius = 7;
			this.btnDefaultMinMax.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDefaultMinMax.Click += new System.EventHandler(this.btnDefaultMinMax_Click);
			// 
			// UIEUVariable
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.panDigital);
			this.Controls.Add(this.panAnalog);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lblUIEUVariable);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIEUVariable";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.panAnalog.ResumeLayout(false);
			this.panAnalog.PerformLayout();
			this.panDigital.ResumeLayout(false);
			this.panDigital.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
		
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if(m_variable.Type!=RalroVio.Controls.Pin.Types.BOOLEAN)
			{
				m_variable.EU=txtEU.Text;
				m_variable.Formula=txtFormula.Text;
				m_variable.InvFormula=txtInvFormula.Text;
				
				// These unboxing casts succeed only if Value holds exactly a double or a ushort; a
				// boxed int, for example, throws InvalidCastException.
				m_variable.MinValue=(double)txtMin.Value;
				m_variable.MaxValue=(double)txtMax.Value;
				m_variable.Deadband=(double)txtDeadBand.Value;
				m_variable.Digits=(ushort)txtDigits.Value;
			}
			else
			{
				m_variable.ZeroText=txtZero.Text;
				m_variable.OneText=txtOne.Text;
			}
			// Setting DialogResult closes the modal dialog and passes OK back to the ShowDialog
			// caller.
			this.DialogResult=DialogResult.OK;		
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Nothing is written back, so the variable keeps its values.
			this.DialogResult=DialogResult.Cancel;
		}

		private void btnDefaultMinMax_Click(object sender, System.EventArgs e)
		{
			// The defaults are shown in the boxes and stored on the variable only on OK. Only
			// the low byte of the type value indexes the default tables.
			txtMin.Value=RalroVio.Controls.Pin.MinValues[(int)(m_variable.Type)&0xFF];
			txtMax.Value=RalroVio.Controls.Pin.MaxValues[(int)(m_variable.Type)&0xFF];
		}
	}
}
