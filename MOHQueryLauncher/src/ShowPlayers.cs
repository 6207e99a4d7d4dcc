/*
 * Shows a read-only dialog titled with a MOHAAServer's name that lists each of its players with
 * their ping in two columns.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MOHQueryLauncher.Classes;

namespace MOHQueryLauncher
{
    public class ShowPlayers : Form
    {
        private ListView playersList;
        private ColumnHeader playerNameColumn;
        private ColumnHeader playerPingColumn;
        private Button closeButton;

        public ShowPlayers(MOHAAServer server)
        {
            this.InitializeComponent();
            this.Text = "Players in " + server.ServerName;
            // A server without a player list gives an empty table instead of an exception.
            if (server.Players != null)
            {
                foreach (MOHAAPlayer current in server.Players)
                {
                    this.playersList.Items.Add(new ListViewItem(new string[] { current.PlayerName, current.PlayerPing.ToString() }));
                }
            }
        }

        private void InitializeComponent()
        {
            this.playersList = new ListView();
            this.playerNameColumn = new ColumnHeader();
            this.playerPingColumn = new ColumnHeader();
            this.closeButton = new Button();
            base.SuspendLayout();
            this.playerNameColumn.Text = "Player";
            this.playerNameColumn.Width = 280;
            this.playerPingColumn.Text = "Ping";
            this.playerPingColumn.Width = 80;
            this.playersList.Columns.AddRange(new ColumnHeader[] { this.playerNameColumn, this.playerPingColumn });
            this.playersList.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.playersList.FullRowSelect = true;
            this.playersList.Location = new Point(12, 12);
            this.playersList.Name = "playersList";
            this.playersList.Size = new Size(400, 300);
            this.playersList.TabIndex = 0;
            this.playersList.View = View.Details;
            this.closeButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.closeButton.Location = new Point(312, 320);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new Size(100, 30);
            this.closeButton.TabIndex = 1;
            this.closeButton.Text = "&Close";
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new EventHandler(this.closeButton_Click);
            base.CancelButton = this.closeButton;
            base.ClientSize = new Size(424, 362);
            base.Controls.Add(this.playersList);
            base.Controls.Add(this.closeButton);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "ShowPlayers";
            base.StartPosition = FormStartPosition.CenterParent;
            base.ResumeLayout(false);
        }

        private void closeButton_Click(object sender, EventArgs e)
        {
            base.Close();
        }
    }
}
