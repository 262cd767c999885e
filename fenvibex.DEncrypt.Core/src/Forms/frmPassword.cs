/*
 * A modal prompt with a masked text box: the caller shows it, checks the result (OK from the OK
 * button or Enter, Cancel from Cancel or Escape), then reads Password.
 */
using System.Drawing;
using System.Windows.Forms;

namespace fenvibex.DEncrypt.Core.Forms
{
    /// <summary>Asks for the encryption password of a run.</summary>
    public class frmPassword : Form
    {
        private readonly TextBox txtPassword = new TextBox { Location = new Point(12, 32), Width = 276, UseSystemPasswordChar = true };

        public frmPassword()
        {
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(132, 66) };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(213, 66) };
            Controls.AddRange(new Control[] { new Label { Text = "Encryption password:", Location = new Point(12, 12), AutoSize = true }, txtPassword, btnOK, btnCancel });
            Text = "D-Encrypt";
            ClientSize = new Size(300, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public string Password
        {
            // Returns the text as typed, empty when nothing was entered; it can still be read
            // after Cancel, so the caller must check the dialog result first.
            get { return txtPassword.Text; }
        }
    }
}
