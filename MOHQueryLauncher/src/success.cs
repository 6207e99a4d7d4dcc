/*
 * Shows the message passed to its constructor in a fixed dialog; OK, or Enter through
 * AcceptButton, closes it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MOHQueryLauncher
{
    public class success : Form
    {
        private Label messageLabel;
        private Button okButton;

        public success(string message)
        {
            this.InitializeComponent();
            this.messageLabel.Text = message;
        }

        private void InitializeComponent()
        {
            this.messageLabel = new Label();
            this.okButton = new Button();
            base.SuspendLayout();
            this.messageLabel.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.messageLabel.Location = new Point(12, 12);
            this.messageLabel.Name = "messageLabel";
            this.messageLabel.Size = new Size(400, 60);
            this.messageLabel.TabIndex = 0;
            this.okButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.okButton.Location = new Point(312, 80);
            this.okButton.Name = "okButton";
            this.okButton.Size = new Size(100, 30);
            this.okButton.TabIndex = 1;
            this.okButton.Text = "&OK";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.okButton_Click);
            base.AcceptButton = this.okButton;
            base.ClientSize = new Size(424, 122);
            base.Controls.Add(this.messageLabel);
            base.Controls.Add(this.okButton);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "success";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Success";
            base.ResumeLayout(false);
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            base.Close();
        }
    }
}
