/*
 * Queries one server typed as two colon-separated parts through ServerList.queryEachServer and
 * prints every key and value it answers, one per line.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using MOHQueryLauncher.Classes.Helpers;

namespace MOHQueryLauncher
{
    public class QueryServerDebugTool : Form
    {
        private ServerList serverList;
        private Label addressLabel;
        private TextBox addressTxt;
        private Button queryButton;
        private TextBox resultTxt;

        public QueryServerDebugTool(ServerList serverList)
        {
            this.serverList = serverList;
            this.InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.addressLabel = new Label();
            this.addressTxt = new TextBox();
            this.queryButton = new Button();
            this.resultTxt = new TextBox();
            base.SuspendLayout();
            this.addressLabel.AutoSize = true;
            this.addressLabel.Location = new Point(12, 15);
            this.addressLabel.Name = "addressLabel";
            this.addressLabel.Text = "IP:Port";
            this.addressTxt.Location = new Point(70, 12);
            this.addressTxt.Name = "addressTxt";
            this.addressTxt.Size = new Size(240, 20);
            this.addressTxt.TabIndex = 0;
            this.queryButton.Location = new Point(322, 10);
            this.queryButton.Name = "queryButton";
            this.queryButton.Size = new Size(90, 26);
            this.queryButton.TabIndex = 1;
            this.queryButton.Text = "&Query";
            this.queryButton.UseVisualStyleBackColor = true;
            this.queryButton.Click += new EventHandler(this.queryButton_Click);
            this.resultTxt.Location = new Point(12, 46);
            this.resultTxt.Multiline = true;
            this.resultTxt.Name = "resultTxt";
            this.resultTxt.ReadOnly = true;
            this.resultTxt.ScrollBars = ScrollBars.Both;
            this.resultTxt.Size = new Size(400, 300);
            this.resultTxt.TabIndex = 2;
            base.AcceptButton = this.queryButton;
            base.ClientSize = new Size(424, 358);
            base.Controls.Add(this.addressLabel);
            base.Controls.Add(this.addressTxt);
            base.Controls.Add(this.queryButton);
            base.Controls.Add(this.resultTxt);
            base.Name = "QueryServerDebugTool";
            this.Text = "Query Server Debug Tool";
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void queryButton_Click(object sender, EventArgs e)
        {
            // Splitting on every colon means the input must hold exactly one; for example "a:b:c"
            // gives three parts and is rejected below.
            string[] array = this.addressTxt.Text.Trim().Split(new char[] { ':' });
            if (array.Length != 2 || !ValidationHelper.IsValidPort(array[1]))
            {
                this.resultTxt.Text = "Enter the server's address as IP:Port.";
                return;
            }
            string text = "";
            foreach (KeyValuePair<string, string> current in this.serverList.queryEachServer(array[0], Convert.ToInt32(array[1])))
            {
                // Values holding ServerList.splitString are broken onto separate lines indented by
                // four spaces.
                text = text + current.Key + ": " + current.Value.Replace(ServerList.splitString, "\r\n    ") + "\r\n";
            }
            // An empty dictionary leaves text empty, and that is reported as no answer.
            this.resultTxt.Text = (text != string.Empty) ? text : "No answer from " + this.addressTxt.Text.Trim() + ".";
        }
    }
}
