/*
 * Asks for a server's password, pre-filled with any entry already saved for that server in the
 * ServerList.ServerPasswords list it shares with the caller. Join writes the typed text back into
 * that list, adding an entry when none matches. It also leaves ServerList.lastUsedPassword holding
 * the launch option built from the text, and closes with DialogResult.OK; cancel closes with
 * DialogResult.Cancel and changes nothing.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MOHQueryLauncher.Classes;

namespace MOHQueryLauncher
{
    public class ServerPassword : Form
    {
        private ServerList serverList;
        private string serverIp;
        private Label passwordLabel;
        private TextBox passwordTxt;
        private Button okButton;
        private Button cancelButton;

        public ServerPassword(ServerList serverList, string serverIp)
        {
            this.serverList = serverList;
            this.serverIp = serverIp;
            this.InitializeComponent();
            this.passwordLabel.Text = "Password for " + serverIp + ":";
            ServerPasswords saved = this.findSavedPassword();
            if (saved != null)
            {
                this.passwordTxt.Text = saved.Password;
            }
        }

        /// <summary>
        /// Matches ServerIP by exact string equality and takes the first hit, so a second entry for
        /// the same server is ignored here.
        /// </summary>
        private ServerPasswords findSavedPassword()
        {
            return (from c in this.serverList.ServerPasswords
                    where c.ServerIP == this.serverIp
                    select c).FirstOrDefault<ServerPasswords>();
        }

        private void InitializeComponent()
        {
            this.passwordLabel = new Label();
            this.passwordTxt = new TextBox();
            this.okButton = new Button();
            this.cancelButton = new Button();
            base.SuspendLayout();
            this.passwordLabel.AutoSize = true;
            this.passwordLabel.Location = new Point(12, 12);
            this.passwordLabel.Name = "passwordLabel";
            this.passwordTxt.Location = new Point(16, 36);
            this.passwordTxt.Name = "passwordTxt";
            this.passwordTxt.Size = new Size(296, 20);
            this.passwordTxt.TabIndex = 0;
            this.passwordTxt.UseSystemPasswordChar = true;
            this.okButton.Location = new Point(122, 70);
            this.okButton.Name = "okButton";
            this.okButton.Size = new Size(90, 30);
            this.okButton.TabIndex = 1;
            this.okButton.Text = "&Join";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.okButton_Click);
            this.cancelButton.Location = new Point(222, 70);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(90, 30);
            this.cancelButton.TabIndex = 2;
            this.cancelButton.Text = "&Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            base.AcceptButton = this.okButton;
            base.CancelButton = this.cancelButton;
            base.ClientSize = new Size(324, 112);
            base.Controls.Add(this.passwordLabel);
            base.Controls.Add(this.passwordTxt);
            base.Controls.Add(this.okButton);
            base.Controls.Add(this.cancelButton);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "ServerPassword";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Server Password";
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            ServerPasswords saved = this.findSavedPassword();
            if (saved == null)
            {
                saved = new ServerPasswords { ServerIP = this.serverIp };
                this.serverList.ServerPasswords.Add(saved);
            }
            // An empty box still updates the entry, and the launch option then ends with the bare
            // prefix.
            saved.Password = this.passwordTxt.Text;
            this.serverList.lastUsedPassword = "+set password " + this.passwordTxt.Text;
            base.DialogResult = DialogResult.OK;
            base.Close();
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            base.DialogResult = DialogResult.Cancel;
            base.Close();
        }
    }
}
