namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using User = Scada.Server.Security.User;

    /// <summary>
    /// A supervision user (used by MainForm.LibraryAndPLCMenus, which refreshes the user's node
    /// after OK): name, user name, password, e-mail and security category, changed in place.
    /// </summary>
    public class UIUser : Form
    {
        public UIUser(User user)
        {
            TextBox txtName = Field("Nome", user.Name, 12);
            TextBox txtUser = Field("Utente", user.UserName, 40);
            TextBox txtPassword = Field("Password", user.Password, 68);
            txtPassword.UseSystemPasswordChar = true;
            TextBox txtEmail = Field("Email", user.Email, 96);
            ComboBox cmbCategory = new ComboBox();
            cmbCategory.DropDownStyle = ComboBoxStyle.DropDownList;
            User.SecurityCategories[] categories = { User.SecurityCategories.Admin, User.SecurityCategories.Manager,
                User.SecurityCategories.Supervisor, User.SecurityCategories.Maintainer, User.SecurityCategories.Guest };
            foreach (User.SecurityCategories c in categories)
            {
                cmbCategory.Items.Add(c.ToString());
                if (c == user.Category) cmbCategory.SelectedIndex = cmbCategory.Items.Count - 1;
            }
            AddRow("Categoria", cmbCategory, 124);

            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(252, 160, 75, 25);
            ok.Click += delegate
            {
                user.Name = txtName.Text;
                user.UserName = txtUser.Text;
                user.Password = txtPassword.Text;
                user.Email = txtEmail.Text;
                if (cmbCategory.SelectedIndex >= 0) user.Category = categories[cmbCategory.SelectedIndex];
                if (App.CurrentProject != null) App.CurrentProject.IsAbsolutelyChanged = true;
                DialogResult = DialogResult.OK;
            };
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(333, 160, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(420, 197);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = user.Name;
        }

        private TextBox Field(string caption, string value, int top)
        {
            TextBox box = new TextBox();
            box.Text = value;
            AddRow(caption, box, top);
            return box;
        }

        private void AddRow(string caption, Control box, int top)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 80, 20);
            box.SetBounds(100, top, 308, 20);
            Controls.Add(label);
            Controls.Add(box);
        }
    }
}
