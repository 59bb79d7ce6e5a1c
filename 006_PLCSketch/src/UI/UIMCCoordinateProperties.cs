using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.Historian;

namespace PLCSketch.UI
{
	/// <summary>
	/// Edits the source coordinate of a historian metacolumn value (UIMetacolumnProperties): a
	/// command, the read task for READTASK/READTASKBIT (its 0-based index in the task list) and the
	/// remaining comma-separated fields, as HistorianMC.GetCoordinate parses them, e.g.
	/// "READTASK,0,1,INT16" or "CONSTVAL,2.5". "-" means no coordinate.
	/// </summary>
	public class UIMCCoordinateProperties : Form
	{
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private SelectBox cmbCommand;
		private SelectBox cmbTask;
		private ExTextBox txtParams;
		private Label lblHint;

		/// <summary>The coordinate built from the fields; read by the caller after OK.</summary>
		public string Coordinate { get; private set; }

		public UIMCCoordinateProperties(string coordinate, List<HistorianTask> tasks)
		{
			InitializeComponent();
			Coordinate = coordinate;
			cmbCommand.AddItem("-", "-");
			foreach (string cmd in new string[] { "READTASK", "READTASKBIT", "CONSTVAL", "RANDOMVAL", "VIRTUALMONTH" })
				cmbCommand.AddItem(cmd, cmd);
			if (tasks != null)
				for (int i = 0; i < tasks.Count; i++)
					cmbTask.AddItem(i, string.Format("{0} - {1}", i + 1, tasks[i].Description));

			string[] parts = (coordinate ?? "-").Split(new char[] { ',' }, 2);
			string command = parts[0].Trim().ToUpper();
			cmbCommand.SelectedItem = cmbCommand.ContainsValue(command) ? command : "-";
			string rest = parts.Length > 1 ? parts[1] : "";
			if (IsTaskCommand(command))
			{
				string[] t = rest.Split(new char[] { ',' }, 2);
				int task;
				if (int.TryParse(t[0], out task))
					cmbTask.SelectedItem = task;
				rest = t.Length > 1 ? t[1] : "";
			}
			txtParams.Text = rest;
			cmbCommand.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbCommand_SelectIndexChanged);
			cmbCommand_SelectIndexChanged(null, null);
		}

		private static bool IsTaskCommand(string command)
		{
			return command == "READTASK" || command == "READTASKBIT";
		}

		private void cmbCommand_SelectIndexChanged(object sender, EventArgs e)
		{
			string command = cmbCommand.SelectedItem as string;
			cmbTask.Enabled = IsTaskCommand(command);
			txtParams.Enabled = command != "-";
			switch (command)
			{
				case "READTASK": lblHint.Text = "offset,tipo (es. 0,INT16; INT16, UINT16, INT32, UINT32, FLOAT...)"; break;
				case "READTASKBIT": lblHint.Text = "offset,bit (es. 2,5)"; break;
				case "CONSTVAL": lblHint.Text = "valore (es. 2.5)"; break;
				case "RANDOMVAL": lblHint.Text = "minimo,massimo (es. 0,100)"; break;
				case "VIRTUALMONTH": lblHint.Text = "12 valori, gennaio..dicembre"; break;
				default: lblHint.Text = ""; break;
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			string command = cmbCommand.SelectedItem as string;
			if (command == null || command == "-")
			{
				Coordinate = "-";
				this.DialogResult = DialogResult.OK;
				return;
			}
			if (IsTaskCommand(command) && cmbTask.SelectedItem == null)
			{
				this.DialogResult = DialogResult.None;
				return;
			}
			string rest = txtParams.Text.Trim();
			if (IsTaskCommand(command))
				rest = cmbTask.SelectedItem.ToString() + (rest != "" ? "," + rest : "");
			Coordinate = rest != "" ? command + "," + rest : command;
			this.DialogResult = DialogResult.OK;
		}

		private T AddRow<T>(string caption, T ctl, int top, int width) where T : Control
		{
			Label lbl = new Label();
			lbl.Text = caption;
			lbl.Location = new Point(10, top + 3);
			lbl.Size = new Size(90, 16);
			ctl.Location = new Point(105, top);
			ctl.Size = new Size(width, 21);
			this.Controls.Add(lbl);
			this.Controls.Add(ctl);
			return ctl;
		}

		private void InitializeComponent()
		{
			this.panBottom = new TitleBar();
			this.btnOK = new exButton();
			this.btnCancel = new exButton();
			this.lblHint = new Label();
			this.SuspendLayout();
			this.cmbCommand = AddRow("Comando", new SelectBox(), 10, 150);
			this.cmbCommand.MaxItems = 8;
			this.cmbTask = AddRow("Task", new SelectBox(), 38, 280);
			this.cmbTask.MaxItems = 8;
			this.txtParams = AddRow("Parametri", new ExTextBox(), 66, 280);
			this.txtParams.Filter = ExTextBox.Filters.Any;
			this.txtParams.BorderStyle = BorderStyle.FixedSingle;
			this.lblHint.Location = new Point(105, 90);
			this.lblHint.Size = new Size(280, 16);
			this.panBottom.Dock = DockStyle.Bottom;
			this.panBottom.Height = 40;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.btnOK.Caption = "OK";
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(230, 8);
			this.btnOK.Size = new Size(75, 24);
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(310, 8);
			this.btnCancel.Size = new Size(75, 24);
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(395, 160);
			this.Controls.Add(this.lblHint);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Coordinata";
			this.ResumeLayout(false);
		}
	}
}
