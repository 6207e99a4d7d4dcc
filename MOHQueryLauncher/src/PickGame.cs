/*
 * Dialog asking which installed game to launch. The constructor clears
 * ServerList.selectedGameToLaunch, enables each radio button only when the matching installed
 * checkbox on ServerList is checked, and preselects the first enabled one. OK writes the chosen
 * game's constant back to that field and returns DialogResult.OK. Cancel or Escape returns
 * DialogResult.Cancel and leaves the field empty.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MOHQueryLauncher
{
    public class PickGame : Form
    {
        private ServerList serverList;
        private Label questionLabel;
        private RadioButton mohaaRadio;
        private RadioButton mohshRadio;
        private RadioButton mohbtRadio;
        private RadioButton mohpaRadio;
        private Button okButton;
        private Button cancelButton;

        public PickGame(ServerList serverList)
        {
            this.serverList = serverList;
            this.InitializeComponent();
            // The field is reset first, so a cancelled dialog leaves no earlier choice behind.
            this.serverList.selectedGameToLaunch = "";
            this.mohaaRadio.Enabled = serverList.mohaaInstalledCB.Checked;
            this.mohshRadio.Enabled = serverList.mohSpearInstalledCB.Checked;
            this.mohbtRadio.Enabled = serverList.mohBrInstalledCB.Checked;
            this.mohpaRadio.Enabled = serverList.mohPaInstalledCB.Checked;
            // The order sets the default, mohaaRadio first, then mohshRadio, mohbtRadio and
            // mohpaRadio; e.g. with only the last two enabled, mohbtRadio is checked. If none is
            // enabled, none is checked.
            foreach (RadioButton current in new RadioButton[] { this.mohaaRadio, this.mohshRadio, this.mohbtRadio, this.mohpaRadio })
            {
                if (current.Enabled)
                {
                    current.Checked = true;
                    break;
                }
            }
        }

        private void InitializeComponent()
        {
            this.questionLabel = new Label();
            this.mohaaRadio = new RadioButton();
            this.mohshRadio = new RadioButton();
            this.mohbtRadio = new RadioButton();
            this.mohpaRadio = new RadioButton();
            this.okButton = new Button();
            this.cancelButton = new Button();
            base.SuspendLayout();
            this.questionLabel.AutoSize = true;
            this.questionLabel.Location = new Point(12, 12);
            this.questionLabel.Name = "questionLabel";
            this.questionLabel.Text = "Which game do you want to start?";
            this.mohaaRadio.AutoSize = true;
            this.mohaaRadio.Location = new Point(16, 44);
            this.mohaaRadio.Name = "mohaaRadio";
            this.mohaaRadio.TabIndex = 0;
            this.mohaaRadio.Text = "Allied Assault";
            this.mohshRadio.AutoSize = true;
            this.mohshRadio.Location = new Point(16, 74);
            this.mohshRadio.Name = "mohshRadio";
            this.mohshRadio.TabIndex = 1;
            this.mohshRadio.Text = "Spearhead";
            this.mohbtRadio.AutoSize = true;
            this.mohbtRadio.Location = new Point(16, 104);
            this.mohbtRadio.Name = "mohbtRadio";
            this.mohbtRadio.TabIndex = 2;
            this.mohbtRadio.Text = "Breakthrough";
            this.mohpaRadio.AutoSize = true;
            this.mohpaRadio.Location = new Point(16, 134);
            this.mohpaRadio.Name = "mohpaRadio";
            this.mohpaRadio.TabIndex = 3;
            this.mohpaRadio.Text = "Pacific Assault";
            this.okButton.Location = new Point(122, 172);
            this.okButton.Name = "okButton";
            this.okButton.Size = new Size(90, 30);
            this.okButton.TabIndex = 4;
            this.okButton.Text = "&OK";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.okButton_Click);
            this.cancelButton.Location = new Point(222, 172);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(90, 30);
            this.cancelButton.TabIndex = 5;
            this.cancelButton.Text = "&Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            base.AcceptButton = this.okButton;
            base.CancelButton = this.cancelButton;
            base.ClientSize = new Size(324, 214);
            base.Controls.Add(this.questionLabel);
            base.Controls.Add(this.mohaaRadio);
            base.Controls.Add(this.mohshRadio);
            base.Controls.Add(this.mohbtRadio);
            base.Controls.Add(this.mohpaRadio);
            base.Controls.Add(this.okButton);
            base.Controls.Add(this.cancelButton);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "PickGame";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Pick a Game";
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            if (this.mohaaRadio.Checked)
            {
                this.serverList.selectedGameToLaunch = ServerList.AA;
            }
            else if (this.mohshRadio.Checked)
            {
                this.serverList.selectedGameToLaunch = ServerList.SH;
            }
            else if (this.mohbtRadio.Checked)
            {
                this.serverList.selectedGameToLaunch = ServerList.BT;
            }
            else if (this.mohpaRadio.Checked)
            {
                this.serverList.selectedGameToLaunch = ServerList.PA;
            }
            // When no radio is checked, no branch runs and OK still returns with an empty
            // selection.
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
