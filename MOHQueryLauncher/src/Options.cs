/*
 * Preferences dialog for the settings held by ServerList. The constructor copies ServerList's
 * current values into the controls, and the font and color buttons update private copies of the
 * grid font and color. Save writes every setting as one comma-joined line to ServerList's options
 * file and then closes. Nothing here assigns ServerList's fields, and Cancel or Escape closes
 * without writing.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace MOHQueryLauncher
{
    public class Options : Form
    {
        private ServerList serverList;
        /// <summary>
        /// Font in FontConverter string form with each comma replaced by a colon, e.g. "Name, 9pt"
        /// is held as "Name: 9pt", so the value adds no comma to the comma-joined save line.
        /// </summary>
        private string gridFont;
        /// <summary>
        /// Decimal integer ARGB string; empty means no color has been chosen yet.
        /// </summary>
        private string gridFontColor;
        private Label mohaaPathLabel;
        private TextBox mohaaPathTxt;
        private Button mohaaBrowseButton;
        private Label mohpaPathLabel;
        private TextBox mohpaPathTxt;
        private Button mohpaBrowseButton;
        private CheckBox skipIntroCB;
        private CheckBox showEmptyCB;
        private CheckBox disableTimerCB;
        private CheckBox showOfflineCB;
        private CheckBox showPrivateCB;
        private CheckBox useLogFileCB;
        private CheckBox useQTrackerCB;
        private Label refreshMinutesLabel;
        private NumericUpDown refreshMinutesNum;
        private Label queryTimeoutLabel;
        private NumericUpDown queryTimeoutNum;
        private Label launchParamsLabel;
        private TextBox launchParamsTxt;
        private Label gameLabel;
        private ComboBox gameComboBox;
        private Button fontButton;
        private Button fontColorButton;
        private Label fontLabel;
        private Button saveButton;
        private Button cancelButton;

        public Options(ServerList serverList)
        {
            this.serverList = serverList;
            this.InitializeComponent();
            this.mohaaPathTxt.Text = serverList.MOHAAPath;
            this.mohpaPathTxt.Text = serverList.MOHPAPath;
            // Integer flags use 1 for on; disableTimerCB is inverted, checked when
            // timerEnabledOption is 0.
            this.skipIntroCB.Checked = serverList.skipIntro == 1;
            // The value must lie within the control's 5 to 10080 range, or the assignment throws.
            this.refreshMinutesNum.Value = serverList.timerCurrentMinutes;
            this.showEmptyCB.Checked = serverList.showEmptyServers == 1;
            this.disableTimerCB.Checked = serverList.timerEnabledOption == 0;
            this.showOfflineCB.Checked = serverList.showOfflineServers == 1;
            this.showPrivateCB.Checked = serverList.showPrivateServers == 1;
            this.launchParamsTxt.Text = serverList.addDefaultParams;
            // Divides queryTimeout by 1000 and raises the result to the control minimum of 1, e.g.
            // 500 gives 0, then 1; values above 600999 exceed the maximum of 600 and make the
            // assignment throw.
            this.queryTimeoutNum.Value = Math.Max(1, serverList.queryTimeout / 1000);
            this.useLogFileCB.Checked = serverList.useLogFile == 1;
            this.useQTrackerCB.Checked = serverList.useQTracker == 1;
            // An empty gameToQueryOnly selects the ALL entry.
            this.gameComboBox.SelectedItem = (serverList.gameToQueryOnly != string.Empty) ? serverList.gameToQueryOnly : ServerList.ALL;
            this.gridFont = serverList.gridFont;
            this.gridFontColor = serverList.gridFontColor;
            // The label shows the font with its commas restored.
            this.fontLabel.Text = this.gridFont.Replace(':', ',');
        }

        private void InitializeComponent()
        {
            this.mohaaPathLabel = new Label();
            this.mohaaPathTxt = new TextBox();
            this.mohaaBrowseButton = new Button();
            this.mohpaPathLabel = new Label();
            this.mohpaPathTxt = new TextBox();
            this.mohpaBrowseButton = new Button();
            this.skipIntroCB = new CheckBox();
            this.showEmptyCB = new CheckBox();
            this.disableTimerCB = new CheckBox();
            this.showOfflineCB = new CheckBox();
            this.showPrivateCB = new CheckBox();
            this.useLogFileCB = new CheckBox();
            this.useQTrackerCB = new CheckBox();
            this.refreshMinutesLabel = new Label();
            this.refreshMinutesNum = new NumericUpDown();
            this.queryTimeoutLabel = new Label();
            this.queryTimeoutNum = new NumericUpDown();
            this.launchParamsLabel = new Label();
            this.launchParamsTxt = new TextBox();
            this.gameLabel = new Label();
            this.gameComboBox = new ComboBox();
            this.fontButton = new Button();
            this.fontColorButton = new Button();
            this.fontLabel = new Label();
            this.saveButton = new Button();
            this.cancelButton = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.refreshMinutesNum)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.queryTimeoutNum)).BeginInit();
            base.SuspendLayout();
            this.mohaaPathLabel.AutoSize = true;
            this.mohaaPathLabel.Location = new Point(12, 15);
            this.mohaaPathLabel.Name = "mohaaPathLabel";
            this.mohaaPathLabel.Text = "MOHAA folder:";
            this.mohaaPathTxt.Location = new Point(130, 12);
            this.mohaaPathTxt.Name = "mohaaPathTxt";
            this.mohaaPathTxt.Size = new Size(300, 20);
            this.mohaaPathTxt.TabIndex = 0;
            this.mohaaBrowseButton.Location = new Point(440, 10);
            this.mohaaBrowseButton.Name = "mohaaBrowseButton";
            this.mohaaBrowseButton.Size = new Size(80, 24);
            this.mohaaBrowseButton.TabIndex = 1;
            this.mohaaBrowseButton.Text = "Browse...";
            this.mohaaBrowseButton.UseVisualStyleBackColor = true;
            this.mohaaBrowseButton.Click += new EventHandler(this.mohaaBrowseButton_Click);
            this.mohpaPathLabel.AutoSize = true;
            this.mohpaPathLabel.Location = new Point(12, 45);
            this.mohpaPathLabel.Name = "mohpaPathLabel";
            this.mohpaPathLabel.Text = "MOHPA folder:";
            this.mohpaPathTxt.Location = new Point(130, 42);
            this.mohpaPathTxt.Name = "mohpaPathTxt";
            this.mohpaPathTxt.Size = new Size(300, 20);
            this.mohpaPathTxt.TabIndex = 2;
            this.mohpaBrowseButton.Location = new Point(440, 40);
            this.mohpaBrowseButton.Name = "mohpaBrowseButton";
            this.mohpaBrowseButton.Size = new Size(80, 24);
            this.mohpaBrowseButton.TabIndex = 3;
            this.mohpaBrowseButton.Text = "Browse...";
            this.mohpaBrowseButton.UseVisualStyleBackColor = true;
            this.mohpaBrowseButton.Click += new EventHandler(this.mohpaBrowseButton_Click);
            this.skipIntroCB.AutoSize = true;
            this.skipIntroCB.Location = new Point(16, 76);
            this.skipIntroCB.Name = "skipIntroCB";
            this.skipIntroCB.TabIndex = 4;
            this.skipIntroCB.Text = "Skip the intro movies";
            this.showEmptyCB.AutoSize = true;
            this.showEmptyCB.Location = new Point(16, 100);
            this.showEmptyCB.Name = "showEmptyCB";
            this.showEmptyCB.TabIndex = 5;
            this.showEmptyCB.Text = "Show empty servers";
            this.showOfflineCB.AutoSize = true;
            this.showOfflineCB.Location = new Point(16, 124);
            this.showOfflineCB.Name = "showOfflineCB";
            this.showOfflineCB.TabIndex = 6;
            this.showOfflineCB.Text = "Show offline servers";
            this.showPrivateCB.AutoSize = true;
            this.showPrivateCB.Location = new Point(16, 148);
            this.showPrivateCB.Name = "showPrivateCB";
            this.showPrivateCB.TabIndex = 7;
            this.showPrivateCB.Text = "Show private (LAN) servers";
            this.disableTimerCB.AutoSize = true;
            this.disableTimerCB.Location = new Point(270, 76);
            this.disableTimerCB.Name = "disableTimerCB";
            this.disableTimerCB.TabIndex = 8;
            this.disableTimerCB.Text = "Disable the automatic refresh";
            this.useLogFileCB.AutoSize = true;
            this.useLogFileCB.Location = new Point(270, 100);
            this.useLogFileCB.Name = "useLogFileCB";
            this.useLogFileCB.TabIndex = 9;
            this.useLogFileCB.Text = "Write the log file";
            this.useQTrackerCB.AutoSize = true;
            this.useQTrackerCB.Location = new Point(270, 124);
            this.useQTrackerCB.Name = "useQTrackerCB";
            this.useQTrackerCB.TabIndex = 10;
            this.useQTrackerCB.Text = "Use the qtracker server lists";
            this.refreshMinutesLabel.AutoSize = true;
            this.refreshMinutesLabel.Location = new Point(12, 185);
            this.refreshMinutesLabel.Name = "refreshMinutesLabel";
            this.refreshMinutesLabel.Text = "Refresh every (minutes):";
            this.refreshMinutesNum.Location = new Point(200, 182);
            this.refreshMinutesNum.Maximum = 10080;
            this.refreshMinutesNum.Minimum = 5;
            this.refreshMinutesNum.Name = "refreshMinutesNum";
            this.refreshMinutesNum.Size = new Size(80, 20);
            this.refreshMinutesNum.TabIndex = 11;
            this.refreshMinutesNum.Value = 5;
            this.queryTimeoutLabel.AutoSize = true;
            this.queryTimeoutLabel.Location = new Point(12, 215);
            this.queryTimeoutLabel.Name = "queryTimeoutLabel";
            this.queryTimeoutLabel.Text = "Query timeout (seconds):";
            this.queryTimeoutNum.Location = new Point(200, 212);
            this.queryTimeoutNum.Maximum = 600;
            this.queryTimeoutNum.Minimum = 1;
            this.queryTimeoutNum.Name = "queryTimeoutNum";
            this.queryTimeoutNum.Size = new Size(80, 20);
            this.queryTimeoutNum.TabIndex = 12;
            this.queryTimeoutNum.Value = 1;
            this.launchParamsLabel.AutoSize = true;
            this.launchParamsLabel.Location = new Point(12, 245);
            this.launchParamsLabel.Name = "launchParamsLabel";
            this.launchParamsLabel.Text = "Extra launch parameters:";
            this.launchParamsTxt.Location = new Point(200, 242);
            this.launchParamsTxt.Name = "launchParamsTxt";
            this.launchParamsTxt.Size = new Size(320, 20);
            this.launchParamsTxt.TabIndex = 13;
            this.gameLabel.AutoSize = true;
            this.gameLabel.Location = new Point(12, 275);
            this.gameLabel.Name = "gameLabel";
            this.gameLabel.Text = "Game to query:";
            this.gameComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.gameComboBox.Items.AddRange(new object[] { ServerList.ALL, ServerList.AA, ServerList.SH, ServerList.BT, ServerList.PA });
            this.gameComboBox.Location = new Point(200, 272);
            this.gameComboBox.Name = "gameComboBox";
            this.gameComboBox.Size = new Size(80, 21);
            this.gameComboBox.TabIndex = 14;
            this.fontButton.Location = new Point(16, 305);
            this.fontButton.Name = "fontButton";
            this.fontButton.Size = new Size(120, 26);
            this.fontButton.TabIndex = 15;
            this.fontButton.Text = "Grid &Font...";
            this.fontButton.UseVisualStyleBackColor = true;
            this.fontButton.Click += new EventHandler(this.fontButton_Click);
            this.fontColorButton.Location = new Point(146, 305);
            this.fontColorButton.Name = "fontColorButton";
            this.fontColorButton.Size = new Size(120, 26);
            this.fontColorButton.TabIndex = 16;
            this.fontColorButton.Text = "Grid Font &Color...";
            this.fontColorButton.UseVisualStyleBackColor = true;
            this.fontColorButton.Click += new EventHandler(this.fontColorButton_Click);
            this.fontLabel.AutoSize = true;
            this.fontLabel.Location = new Point(276, 311);
            this.fontLabel.Name = "fontLabel";
            this.saveButton.Location = new Point(330, 345);
            this.saveButton.Name = "saveButton";
            this.saveButton.Size = new Size(90, 30);
            this.saveButton.TabIndex = 17;
            this.saveButton.Text = "&Save";
            this.saveButton.UseVisualStyleBackColor = true;
            this.saveButton.Click += new EventHandler(this.saveButton_Click);
            this.cancelButton.Location = new Point(430, 345);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(90, 30);
            this.cancelButton.TabIndex = 18;
            this.cancelButton.Text = "&Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            base.AcceptButton = this.saveButton;
            base.CancelButton = this.cancelButton;
            base.ClientSize = new Size(534, 387);
            base.Controls.AddRange(new Control[]
            {
                this.mohaaPathLabel, this.mohaaPathTxt, this.mohaaBrowseButton,
                this.mohpaPathLabel, this.mohpaPathTxt, this.mohpaBrowseButton,
                this.skipIntroCB, this.showEmptyCB, this.showOfflineCB, this.showPrivateCB,
                this.disableTimerCB, this.useLogFileCB, this.useQTrackerCB,
                this.refreshMinutesLabel, this.refreshMinutesNum, this.queryTimeoutLabel, this.queryTimeoutNum,
                this.launchParamsLabel, this.launchParamsTxt, this.gameLabel, this.gameComboBox,
                this.fontButton, this.fontColorButton, this.fontLabel, this.saveButton, this.cancelButton
            });
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "Options";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Preferences";
            ((System.ComponentModel.ISupportInitialize)(this.refreshMinutesNum)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.queryTimeoutNum)).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Shared by both Browse buttons: it opens the dialog at the box's current path and writes
        /// back only on OK, so cancelling keeps the old text.
        /// </summary>
        private void pickFolder(TextBox pathTxt)
        {
            using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
            {
                folderBrowserDialog.SelectedPath = pathTxt.Text;
                if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    pathTxt.Text = folderBrowserDialog.SelectedPath;
                }
            }
        }

        private void mohaaBrowseButton_Click(object sender, EventArgs e)
        {
            this.pickFolder(this.mohaaPathTxt);
        }

        private void mohpaBrowseButton_Click(object sender, EventArgs e)
        {
            this.pickFolder(this.mohpaPathTxt);
        }

        private void fontButton_Click(object sender, EventArgs e)
        {
            FontConverter fontConverter = new FontConverter();
            using (FontDialog fontDialog = new FontDialog())
            {
                // With no stored font the dialog keeps its default font.
                if (this.gridFont != string.Empty)
                {
                    // Colons go back to commas so that FontConverter can parse the string.
                    fontDialog.Font = fontConverter.ConvertFromString(this.gridFont.Replace(':', ',')) as Font;
                }
                if (fontDialog.ShowDialog() == DialogResult.OK)
                {
                    this.gridFont = fontConverter.ConvertToString(fontDialog.Font).Replace(',', ':');
                    this.fontLabel.Text = this.gridFont.Replace(':', ',');
                }
            }
        }

        private void fontColorButton_Click(object sender, EventArgs e)
        {
            using (ColorDialog colorDialog = new ColorDialog())
            {
                if (this.gridFontColor != string.Empty)
                {
                    // Parses the decimal ARGB string written below; a non-numeric value makes
                    // Convert.ToInt32 throw.
                    colorDialog.Color = Color.FromArgb(Convert.ToInt32(this.gridFontColor));
                }
                if (colorDialog.ShowDialog() == DialogResult.OK)
                {
                    // ToArgb packs alpha, red, green and blue into one int, e.g. opaque red is
                    // stored as "-65536".
                    this.gridFontColor = colorDialog.Color.ToArgb().ToString();
                }
            }
        }

        /// <summary>
        /// Turns a checkbox state into the "1" or "0" text used for each flag in the saved line.
        /// </summary>
        private static string onOff(bool on)
        {
            return on ? "1" : "0";
        }

        private void saveButton_Click(object sender, EventArgs e)
        {
            // Positions are fixed at fifteen fields, from mohaaPathTxt first to mohpaPathTxt last,
            // so inserting or reordering an entry shifts every later field. The timeout is written
            // in seconds as shown. The fifth field is the disable box's own state, so 1 means the
            // automatic refresh is off.
            string[] fields = new string[]
            {
                this.mohaaPathTxt.Text,
                onOff(this.skipIntroCB.Checked),
                this.refreshMinutesNum.Value.ToString(),
                onOff(this.showEmptyCB.Checked),
                onOff(this.disableTimerCB.Checked),
                onOff(this.showOfflineCB.Checked),
                onOff(this.showPrivateCB.Checked),
                this.launchParamsTxt.Text,
                this.queryTimeoutNum.Value.ToString(),
                onOff(this.useLogFileCB.Checked),
                onOff(this.useQTrackerCB.Checked),
                this.gridFont,
                this.gridFontColor,
                this.gameComboBox.SelectedItem.ToString(),
                this.mohpaPathTxt.Text
            };
            // WriteAllText replaces the file's previous content with this single line.
            File.WriteAllText(this.serverList.optionsFile, string.Join(",", fields));
            base.Close();
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            // Closes without writing, so font and color choices made in this session are
            // discarded.
            base.Close();
        }
    }
}
