/*
 * Edits a Program's properties in a modal dialog. The constructor fills the controls from the
 * program and from its PLC's boolean variables. The execution-mode handler turns the run-variable
 * selector on only for EVENT mode. btnOK_Click writes the values back into m_program and puts the
 * name text in NewName instead of assigning it. PrintState is a plain holder that pairs an object
 * with print flags and a page count.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.Properties;
using PLCSketch.Resources;
namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIProgramProperties.
	/// </summary>
	public class UIProgramProperties : Form
	{
		#region Declarations

		private Label label1;
		private System.ComponentModel.IContainer components = null;
		private RalroVio.Controls.exButton btnOK;
		private RalroVio.Controls.exButton btnCancel;
		private RalroVio.Controls.TitleBar panBottom;
		internal RalroVio.Controls.ExTextBox txtName;
		private Label label2;
		private Label Cliente;
		private Label label3;
		internal RalroVio.Controls.ExTextBox txtRemark;
		private Label label5;
		internal RalroVio.Controls.ExTextBox txtCycleTime;
		private RalroVio.Controls.SelectBox cmbExecutionModes;
		/// <summary>
		/// The program being edited. Nothing is written to it until OK is clicked, so Cancel leaves
		/// it as it was.
		/// </summary>
		private Program m_program;
		private RalroVio.Controls.SelectBox cmbExecution;
		private RalroVio.Controls.SelectBox cmbOrderType;
		private Label label4;
		private RalroVio.Controls.SelectBox cmbSheetSize;
		private Label label6;

		#endregion

		#region Constructors

		public UIProgramProperties(Program program)
		{
			m_program = program;
			// Must run before any control access, because the controls are created here.
			InitializeComponent();
			txtName.Text = program.Name;
			txtName.Filter = ExTextBox.Filters.AlphaNumericsAscii;

			txtName.MaxLength = 255;
			txtName.Text = program.Name;

			txtRemark.Filter = ExTextBox.Filters.ALL;
			txtRemark.MaxLength = 255;
			txtRemark.Text = program.Remark;

			// Only BOOLEAN variables can be run variables, and each one is keyed by its ID so the
			// selection maps straight back to RunVariableID.
			foreach(Variable v in program.PLC.Variables)
			{
				if(v.Type==RalroVio.Controls.Pin.Types.BOOLEAN)
				cmbExecution.AddItem(v.ID, v.Name);
			}

			cmbExecution.SelectedItem = program.RunVariableID;

			txtCycleTime.Filter=ExTextBox.Filters.NUMERIC;
			txtCycleTime.MaxLength = 6;
			txtCycleTime.Value = program.CycleTime;

			// ExecutionModes
			cmbExecutionModes.AddItem(Program.ExecutionModes.CYCLIC, App.Resources.GetString("STRING_PROGRAM_CYCLIC"));
			// DDCWce PLCs keep the same mode values and change only their display labels.
			if(program.PLC is DDCWce)
			{
				cmbExecutionModes.AddItem(Program.ExecutionModes.ONE_SHOOT, App.Resources.GetString("STRING_PROGRAMWCE_ONESHOOT"));
				cmbExecutionModes.AddItem(Program.ExecutionModes.ONE_3SHOOT, App.Resources.GetString("STRING_PROGRAMWCE_ONE3SHOOT"));
			}
			else
			{
				cmbExecutionModes.AddItem(Program.ExecutionModes.ONE_SHOOT, App.Resources.GetString("STRING_PROGRAM_ONESHOOT"));
				cmbExecutionModes.AddItem(Program.ExecutionModes.ONE_3SHOOT, App.Resources.GetString("STRING_PROGRAM_ONE3SHOOT"));
			};
			cmbExecutionModes.AddItem(Program.ExecutionModes.EVENT, App.Resources.GetString("STRING_PROGRAM_EVENT"));
			cmbExecutionModes.SelectedItem = program.ExecutionMode;

			// The handler is wired after the current mode is selected and then called once
			// directly, so the run-variable selector's enabled state matches the starting mode.
			// The handler ignores its arguments, so the nulls are harmless.
			cmbExecutionModes.SelectIndexChanged += cmbExecutionModes_SelectIndexChanged;
			cmbExecutionModes_SelectIndexChanged(null, null);

			// Order
			cmbOrderType.AddItem(0, ResStrings.STRING_FBDORDER_EXEFLOW);
			// The item keys are the stored CompilerReorder values, so the display order (0, 1, 3,
			// 2) can change without changing what gets saved.
			cmbOrderType.AddItem(1, ResStrings.STRING_FBDORDER_GRIDX);
			cmbOrderType.AddItem(3, ResStrings.STRING_FBDORDER_MANUALCODE);
			cmbOrderType.AddItem(2, ResStrings.STRING_FBDORDER_NONE);
			cmbOrderType.SelectedItem = program.CompilerReorder;

			// Sheet size
			cmbSheetSize.AddItem("",ResStrings.STRING_SHEETSIZE_NORMAL);
			// The keys are strings that btnOK_Click copies unchanged into FBDProgram.SheetSize.
			cmbSheetSize.AddItem("534,378",ResStrings.STRING_SHEETSIZE_LARGE);
			cmbSheetSize.AddItem("712,504",ResStrings.STRING_SHEETSIZE_VERYLARGE);

			if(program is FBDProgram)
			{
				cmbSheetSize.SelectedItem = (program as FBDProgram).SheetSize;
				// A stored size that matches no key leaves no selection, so the first item is
				// chosen instead.
				if(cmbSheetSize.SelectedItem == null) 
					cmbSheetSize.SelectedIndex = 0;
			}
		}

		private void cmbExecutionModes_SelectIndexChanged(object sender, EventArgs e)
		{
			if((Program.ExecutionModes) cmbExecutionModes.SelectedItem == Program.ExecutionModes.EVENT)
			{
				cmbExecution.Enabled = true;
			}
			else
			{
				cmbExecution.Enabled = false;
				// For any mode other than EVENT, the first boolean variable is forced. On OK, that
				// variable's ID replaces RunVariableID.
				cmbExecution.SelectedIndex = 0;
			}
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#endregion

		#region InitializeComponent

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof (UIProgramProperties));
			this.txtName = new ExTextBox();
			this.label1 = new Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.txtRemark = new ExTextBox();
			this.Cliente = new Label();
			this.txtCycleTime = new ExTextBox();
			this.label2 = new Label();
			this.label3 = new Label();
			this.cmbExecutionModes = new RalroVio.Controls.SelectBox();
			this.label5 = new Label();
			this.cmbExecution = new RalroVio.Controls.SelectBox();
			this.cmbOrderType = new RalroVio.Controls.SelectBox();
			this.label4 = new Label();
			this.cmbSheetSize = new RalroVio.Controls.SelectBox();
			this.label6 = new Label();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.txtName.BackColor = SystemColors.Window;
			this.txtName.BorderColor = SystemColors.AppWorkspace;
			this.txtName.BorderStyle = BorderStyle.FixedSingle;
			this.txtName.Filter = ExTextBox.Filters.ALL;
			this.txtName.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.ReadOnly = true;
			this.txtName.Value = "";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = SystemColors.ControlLightLight;
			this.panBottom.ForeColor = Color.White;
			this.panBottom.HTextAlign = HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = SystemColors.Control;
			this.btnOK.ButtonBorderColor = Color.FromArgb(112, 112, 112);
			this.btnOK.ButtonEndColor = Color.FromArgb(192, 192, 255);
			this.btnOK.ButtonStartColor = Color.FromArgb(0, 0, 192);
			this.btnOK.Caption = "Ok";
			this.btnOK.Cursor = Cursors.Hand;
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.ForeColor = Color.White;
			this.btnOK.Image = null;
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.TrasparentColor = Color.Purple;
			this.btnOK.Click += this.btnOK_Click;
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.BackColor = SystemColors.Control;
			this.btnCancel.ButtonBorderColor = Color.FromArgb(112, 112, 112);
			this.btnCancel.ButtonEndColor = Color.FromArgb(192, 192, 255);
			this.btnCancel.ButtonStartColor = Color.FromArgb(0, 0, 192);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = Cursors.Hand;
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.ForeColor = Color.White;
			this.btnCancel.Image = null;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.TrasparentColor = Color.Purple;
			this.btnCancel.Click += this.btnCancel_Click;
			// 
			// txtRemark
			// 
			this.txtRemark.BackColor = SystemColors.Window;
			this.txtRemark.BorderColor = SystemColors.AppWorkspace;
			this.txtRemark.BorderStyle = BorderStyle.FixedSingle;
			this.txtRemark.Filter = ExTextBox.Filters.ALL;
			this.txtRemark.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.txtRemark, "txtRemark");
			this.txtRemark.Name = "txtRemark";
			this.txtRemark.Value = "";
			// 
			// Cliente
			// 
			resources.ApplyResources(this.Cliente, "Cliente");
			this.Cliente.Name = "Cliente";
			// 
			// txtCycleTime
			// 
			this.txtCycleTime.BackColor = SystemColors.Window;
			this.txtCycleTime.BorderColor = SystemColors.AppWorkspace;
			this.txtCycleTime.BorderStyle = BorderStyle.FixedSingle;
			this.txtCycleTime.Filter = ExTextBox.Filters.ALL;
			this.txtCycleTime.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.txtCycleTime, "txtCycleTime");
			this.txtCycleTime.Name = "txtCycleTime";
			this.txtCycleTime.Value = "";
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
			// cmbExecutionModes
			// 
			this.cmbExecutionModes.BackBorderColor = Color.Black;
			this.cmbExecutionModes.BackColor = SystemColors.Window;
			this.cmbExecutionModes.BackEndColor = Color.White;
			this.cmbExecutionModes.BackStartColor = Color.CornflowerBlue;
			this.cmbExecutionModes.BorderColor = SystemColors.AppWorkspace;
			this.cmbExecutionModes.ButtonBorderColor = SystemColors.AppWorkspace;
			this.cmbExecutionModes.ButtonEndColor = Color.LightBlue;
			this.cmbExecutionModes.ButtonStartColor = Color.Navy;
			this.cmbExecutionModes.DrawBorder = true;
			this.cmbExecutionModes.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.cmbExecutionModes, "cmbExecutionModes");
			this.cmbExecutionModes.MaxItems = 8;
			this.cmbExecutionModes.Name = "cmbExecutionModes";
			this.cmbExecutionModes.Radius = 0;
			this.cmbExecutionModes.SelectedIndex = -1;
			this.cmbExecutionModes.SelectedItem = null;
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			// 
			// cmbExecution
			// 
			this.cmbExecution.BackBorderColor = Color.Black;
			this.cmbExecution.BackColor = SystemColors.Window;
			this.cmbExecution.BackEndColor = Color.White;
			this.cmbExecution.BackStartColor = Color.CornflowerBlue;
			this.cmbExecution.BorderColor = SystemColors.AppWorkspace;
			this.cmbExecution.ButtonBorderColor = SystemColors.AppWorkspace;
			this.cmbExecution.ButtonEndColor = Color.LightBlue;
			this.cmbExecution.ButtonStartColor = Color.Navy;
			this.cmbExecution.DrawBorder = true;
			this.cmbExecution.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.cmbExecution, "cmbExecution");
			this.cmbExecution.MaxItems = 8;
			this.cmbExecution.Name = "cmbExecution";
			this.cmbExecution.Radius = 0;
			this.cmbExecution.SelectedIndex = -1;
			this.cmbExecution.SelectedItem = null;
			// 
			// cmbOrderType
			// 
			this.cmbOrderType.BackBorderColor = Color.Black;
			this.cmbOrderType.BackColor = SystemColors.Window;
			this.cmbOrderType.BackEndColor = Color.White;
			this.cmbOrderType.BackStartColor = Color.CornflowerBlue;
			this.cmbOrderType.BorderColor = SystemColors.AppWorkspace;
			this.cmbOrderType.ButtonBorderColor = SystemColors.AppWorkspace;
			this.cmbOrderType.ButtonEndColor = Color.LightBlue;
			this.cmbOrderType.ButtonStartColor = Color.Navy;
			this.cmbOrderType.DrawBorder = true;
			this.cmbOrderType.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.cmbOrderType, "cmbOrderType");
			this.cmbOrderType.MaxItems = 8;
			this.cmbOrderType.Name = "cmbOrderType";
			this.cmbOrderType.Radius = 0;
			this.cmbOrderType.SelectedIndex = -1;
			this.cmbOrderType.SelectedItem = null;
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// cmbSheetSize
			// 
			this.cmbSheetSize.BackBorderColor = Color.Black;
			this.cmbSheetSize.BackColor = SystemColors.Window;
			this.cmbSheetSize.BackEndColor = Color.White;
			this.cmbSheetSize.BackStartColor = Color.CornflowerBlue;
			this.cmbSheetSize.BorderColor = SystemColors.AppWorkspace;
			this.cmbSheetSize.ButtonBorderColor = SystemColors.AppWorkspace;
			this.cmbSheetSize.ButtonEndColor = Color.LightBlue;
			this.cmbSheetSize.ButtonStartColor = Color.Navy;
			this.cmbSheetSize.DrawBorder = true;
			this.cmbSheetSize.ForeColor = SystemColors.WindowText;
			resources.ApplyResources(this.cmbSheetSize, "cmbSheetSize");
			this.cmbSheetSize.MaxItems = 8;
			this.cmbSheetSize.Name = "cmbSheetSize";
			this.cmbSheetSize.Radius = 0;
			this.cmbSheetSize.SelectedIndex = -1;
			this.cmbSheetSize.SelectedItem = null;
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			// 
			// UIProgramProperties
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = SystemColors.Window;
			this.Controls.Add(this.cmbSheetSize);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbOrderType);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbExecution);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.cmbExecutionModes);
			this.Controls.Add(this.txtCycleTime);
			this.Controls.Add(this.txtRemark);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.Cliente);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIProgramProperties";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		#region Events
		
		private void btnOK_Click(object sender, EventArgs e)
		{
			// Only recorded here; the caller decides whether to apply it.
			NewName = txtName.Text;
			m_program.Remark = txtRemark.Text;
			// Null when the PLC has no boolean variables, in which case RunVariableID is kept.
			if(cmbExecution.SelectedItem != null)
				m_program.RunVariableID =(int)cmbExecution.SelectedItem;
			string cycleTime = Convert.ToString(txtCycleTime.Value);
			// A blank field keeps the old cycle time. Input is limited to six characters, so
			// digits-only text always fits in an int.
			if(cycleTime != null && cycleTime.Trim().Length > 0)
				m_program.CycleTime = Convert.ToInt32(cycleTime);
			m_program.ExecutionMode = (Program.ExecutionModes) cmbExecutionModes.SelectedItem;
			m_program.CompilerReorder = (int) cmbOrderType.SelectedItem;
			if(m_program is FBDProgram)
				(m_program as FBDProgram).SheetSize = (string) cmbSheetSize.SelectedItem;

			// Setting DialogResult closes the modal dialog with OK.
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		public string NewName;
		#endregion
	}

	public class PrintState
	{
		public object Object;
		public bool Printed;
		public bool IndexPrinted;
		public bool IndexPrintedMid;
		public bool ToPrint;
		public int Pages;

		public PrintState(bool state, object obj, int pages)
		{
			// IndexPrintedMid and ToPrint stay at their default of false.
			IndexPrinted = false;
			Printed = state;
			Object = obj;
			Pages = pages;
		}
	}
}
