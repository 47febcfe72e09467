/*
 * Builds a fixed sign-in form with a user-name box and a masked password box. Its OK and Cancel
 * buttons set the dialog result, and the caller reads UserName and Password after ShowDialog
 * returns.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Translation.Dialog
{
    /// <summary>Asks for the user name and password of the add-in's web service.</summary>
    public class LoginDialog : Form
    {
        /// <summary>
        /// The control Names userName and password let other code find these boxes through Controls
        /// by name.
        /// </summary>
        private readonly TextBox _userName = new TextBox { Name = "userName", Location = new Point(100, 12), Width = 180 };
        private readonly TextBox _password = new TextBox { Name = "password", Location = new Point(100, 42), Width = 180, UseSystemPasswordChar = true };

        public LoginDialog()
        {
            Text = "Sign in";
            ClientSize = new Size(300, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(124, 76) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 76) };
            Controls.AddRange(new Control[]
            {
                new Label { Text = "User name", Location = new Point(12, 15), AutoSize = true }, _userName,
                new Label { Text = "Password", Location = new Point(12, 45), AutoSize = true }, _password, ok, cancel
            });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>
        /// These are read after the dialog closes; they return the boxes' text unchanged, which is
        /// empty when nothing was typed.
        /// </summary>
        public string UserName => _userName.Text;
        public string Password => _password.Text;
    }
}
