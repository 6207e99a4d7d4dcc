/*
 * Dialog for editing the manual server list file named by ServerList. The constructor loads the
 * file's text if the file exists. Save overwrites the file with the box's full text and closes.
 * Cancel or Escape closes without writing.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace MOHQueryLauncher
{
    public class ManualAdd : Form
    {
        private ServerList serverList;
        private Label serversLabel;
        private TextBox serversTxt;
        private Button saveButton;
        private Button cancelButton;

        public ManualAdd(ServerList serverList)
        {
            this.serverList = serverList;
            this.InitializeComponent();
            if (File.Exists(serverList.manualServerListFile))
            {
                // The box stays empty when the file is missing; Save then creates the file.
                this.serversTxt.Text = File.ReadAllText(serverList.manualServerListFile);
            }
        }

        private void InitializeComponent()
        {
            this.serversLabel = new Label();
            this.serversTxt = new TextBox();
            this.saveButton = new Button();
            this.cancelButton = new Button();
            base.SuspendLayout();
            this.serversLabel.AutoSize = true;
            this.serversLabel.Location = new Point(12, 12);
            this.serversLabel.Name = "serversLabel";
            this.serversLabel.Text = "Servers to query, one IP:Port a line:";
            this.serversTxt.AcceptsReturn = true;
            this.serversTxt.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.serversTxt.Location = new Point(16, 36);
            this.serversTxt.Multiline = true;
            this.serversTxt.Name = "serversTxt";
            this.serversTxt.ScrollBars = ScrollBars.Vertical;
            this.serversTxt.Size = new Size(396, 300);
            this.serversTxt.TabIndex = 0;
            this.saveButton.Location = new Point(222, 346);
            this.saveButton.Name = "saveButton";
            this.saveButton.Size = new Size(90, 30);
            this.saveButton.TabIndex = 1;
            this.saveButton.Text = "&Save";
            this.saveButton.UseVisualStyleBackColor = true;
            this.saveButton.Click += new EventHandler(this.saveButton_Click);
            this.cancelButton.Location = new Point(322, 346);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(90, 30);
            this.cancelButton.TabIndex = 2;
            this.cancelButton.Text = "&Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            base.CancelButton = this.cancelButton;
            base.ClientSize = new Size(424, 388);
            base.Controls.Add(this.serversLabel);
            base.Controls.Add(this.serversTxt);
            base.Controls.Add(this.saveButton);
            base.Controls.Add(this.cancelButton);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "ManualAdd";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Specify Servers to Query";
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void saveButton_Click(object sender, EventArgs e)
        {
            File.WriteAllText(this.serverList.manualServerListFile, this.serversTxt.Text);
            base.Close();
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            base.Close();
        }
    }
}
