using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace RalroVio.Forms
{
	/// <summary>
	/// Asks for a user name and a password. The dialog only collects them: the caller compares
	/// Username and Password with the credentials it holds once ShowDialog returns OK.
	/// </summary>
	public class Login : Form
	{
		private Label lblUserName;
		private Label lblPassword;
		private ExTextBox txtUserName;
		private ExTextBox txtPassword;
		private Button btnOk;
		private Button btnCancel;

		public Login()
		{
			InitializeComponent();
		}

		public string Username
		{
			get { return txtUserName.Text; }
		}

		public string Password
		{
			get { return txtPassword.Text; }
		}

		private void InitializeComponent()
		{
			this.lblUserName = new Label();
			this.lblPassword = new Label();
			this.txtUserName = new ExTextBox();
			this.txtPassword = new ExTextBox();
			this.btnOk = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			this.lblUserName.Location = new Point(8, 16);
			this.lblUserName.Size = new Size(96, 16);
			this.lblUserName.Text = "Nome Utente";
			this.lblPassword.Location = new Point(8, 48);
			this.lblPassword.Size = new Size(96, 16);
			this.lblPassword.Text = "Password";
			this.txtUserName.Location = new Point(104, 12);
			this.txtUserName.Size = new Size(178, 20);
			this.txtUserName.TabIndex = 0;
			this.txtPassword.Location = new Point(104, 44);
			this.txtPassword.Size = new Size(178, 20);
			this.txtPassword.PasswordChar = '#';
			this.txtPassword.TabIndex = 1;
			this.txtPassword.EnterPress += new ExTextBox.EnterPressDelegate(this.txtPassword_EnterPress);
			this.btnOk.DialogResult = DialogResult.OK;
			this.btnOk.Location = new Point(104, 80);
			this.btnOk.Size = new Size(84, 28);
			this.btnOk.TabIndex = 2;
			this.btnOk.Text = "Ok";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(198, 80);
			this.btnCancel.Size = new Size(84, 28);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Annulla";
			this.AcceptButton = this.btnOk;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(296, 118);
			this.Controls.AddRange(new Control[] { this.lblUserName, this.txtUserName, this.lblPassword, this.txtPassword, this.btnOk, this.btnCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Login";
			this.ResumeLayout(false);
		}

		private void txtPassword_EnterPress(object sender, EnterPressEventArgs e)
		{
			this.DialogResult = DialogResult.OK;
		}
	}
}
