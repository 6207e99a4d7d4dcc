using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using MOHQueryLauncher;
using MOHQueryLauncher.Classes;
using Xunit;

// The forms share one display and one set of open windows: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MOHQueryLauncher.Tests
{
    // ServerList without its start-up work (Load reads the program's own folder and refreshes over
    // the network), so that a test can show the window and drive its controls against a temporary folder.
    internal class ServerListWithoutStart : ServerList
    {
        /// <summary>
        /// Not calling base.OnLoad means the form's Load event is never raised, so no Load handler
        /// runs when the window is shown.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
        }
    }

    // A temporary folder that stands for the program's own folder, and the game stand-ins in it.
    internal sealed class Sandbox : IDisposable
    {
        /// <summary>
        /// Format "N" gives the GUID as 32 hex digits without hyphens, so each Sandbox gets its own
        /// folder and tests never share files.
        /// </summary>
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "mohq-test-" + Guid.NewGuid().ToString("N"));

        public Sandbox()
        {
            Directory.CreateDirectory(this.Folder);
        }

        public string FilePath(string name)
        {
            return Path.Combine(this.Folder, name);
        }

        /// <summary>
        /// The new() constraint lets the same method build the subclass or a plain ServerList. The
        /// paths are set after construction, so they only govern work done later, such as
        /// getOptions, the exit handler or Load.
        /// </summary>
        public T NewServerList<T>() where T : ServerList, new()
        {
            T serverList = new T();
            serverList.optionsFile = this.FilePath("options.txt");
            serverList.manualServerListFile = this.FilePath("servers.txt");
            serverList.baseServerListFile = this.FilePath("base_server_list.txt");
            serverList.qTrackerServersListMOHAAFile = this.FilePath("qtracker_server_list_mohaa.txt");
            serverList.qTrackerServersListMOHSHFile = this.FilePath("qtracker_server_list_mohsh.txt");
            serverList.qTrackerServersListMOHBTFile = this.FilePath("qtracker_server_list_mohbt.txt");
            serverList.qTrackerServersListMOHPAFile = this.FilePath("qtracker_server_list_mohpa.txt");
            serverList.lastUpdatedLog = this.FilePath("updateLog.txt");
            serverList.favoriteServerListFile = this.FilePath("favservers.txt");
            serverList.serviceFile = this.FilePath("service_address.txt");
            serverList.columnPreferencesFile = this.FilePath("column_prefs.txt");
            serverList.logFile = this.FilePath("logfile.txt");
            serverList.serverPasswordsFile = this.FilePath("entered_serverpasswords.bin");
            serverList.serverCountriesFile = this.FilePath("server_countries.bin");
            return serverList;
        }

        /// <summary>
        /// Gives a window whose OnLoad is intact; the save-and-reload test uses it without showing
        /// it.
        /// </summary>
        public ServerList NewServerList()
        {
            return this.NewServerList<ServerList>();
        }

        // Game executables that write their name and arguments to launched.txt in their working folder.
        public void AddGames(params string[] binaries)
        {
            foreach (string binary in binaries)
            {
                // Each script appends one line, its own file name followed by its arguments, to
                // launched.txt in the current working folder; for example, a binary named game run
                // with "a b" adds "game a b".
                File.WriteAllText(this.FilePath(binary), "#!/bin/sh\necho \"$(basename \"$0\") $*\" >> launched.txt\n");
                // WaitForExit makes sure the script is executable before any test can launch it.
                Process.Start("chmod", "+x \"" + this.FilePath(binary) + "\"").WaitForExit();
            }
        }

        /// <summary>
        /// Polls up to 100 times, 100 ms apart (about ten seconds), until launched.txt has at least
        /// count lines. It returns whatever text is there even if fewer lines arrived, or an empty
        /// string if the file never appeared. Lines are found only if the games were started with
        /// the sandbox folder as their working folder.
        /// </summary>
        public string WaitForLaunches(int count)
        {
            string file = this.FilePath("launched.txt");
            for (int i = 0; i < 100 && (!File.Exists(file) || File.ReadAllLines(file).Length < count); i++)
            {
                Thread.Sleep(100);
            }
            return File.Exists(file) ? File.ReadAllText(file) : "";
        }

        public void Dispose()
        {
            Directory.Delete(this.Folder, true);
        }
    }

    // A game server on 127.0.0.1 that answers each datagram with one status answer, or never answers.
    internal sealed class FakeGameServer : IDisposable
    {
        /// <summary>
        /// Code page 28591 is ISO-8859-1, which maps each byte 0 to 255 to the char of the same
        /// value, so the leading \xFF bytes of an answer survive the conversion both ways.
        /// </summary>
        private static readonly Encoding latin1 = Encoding.GetEncoding(28591);
        /// <summary>
        /// Port 0 lets the system pick a free port; Address reads the chosen port back from the
        /// bound socket.
        /// </summary>
        private readonly UdpClient udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0));
        /// <summary>
        /// Every datagram received is recorded here under a lock on the list, whether or not it is
        /// answered.
        /// </summary>
        public readonly List<string> Requests = new List<string>();

        public FakeGameServer(string answer)
        {
            // Receive blocks until a datagram arrives. Dispose closes the socket, which makes
            // Receive throw SocketException or ObjectDisposedException; both are caught, and that
            // ends the loop. With a null answer the server records requests but never replies.
            Thread thread = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        IPEndPoint from = null;
                        byte[] request = this.udp.Receive(ref from);
                        lock (this.Requests)
                        {
                            this.Requests.Add(latin1.GetString(request));
                        }
                        if (answer != null)
                        {
                            byte[] bytes = latin1.GetBytes(answer);
                            this.udp.Send(bytes, bytes.Length, from);
                        }
                    }
                }
                catch (SocketException)
                {
                }
                catch (ObjectDisposedException)
                {
                }
            });
            // A background thread does not keep the test process alive if Dispose is never
            // reached.
            thread.IsBackground = true;
            thread.Start();
        }

        public string Address
        {
            get { return "127.0.0.1:" + ((IPEndPoint)this.udp.Client.LocalEndPoint).Port; }
        }

        public static string StatusAnswer(string name, string map, string gameType, string maxClients, string version, params string[] players)
        {
            // Four 0xFF bytes, then statusResponse, then backslash-separated key/value pairs, then
            // one line per player string as given. The test passes "80 \"Cpl. Upham\"" as one
            // player, and with sv_maxclients 16 it expects the grid to show 1/16.
            return "\xFF\xFF\xFF\xFFstatusResponse\n\\sv_hostname\\" + name + "\\mapname\\" + map + "\\g_gametypestring\\" + gameType
                + "\\sv_maxclients\\" + maxClients + "\\version\\" + version + "\n" + string.Concat(players.Select(p => p + "\n"));
        }

        public void Dispose()
        {
            this.udp.Close();
        }
    }

    internal static class UI
    {
        /// <summary>
        /// Searches all nested controls by name. Single throws if there is no match or more than
        /// one, and the cast throws if the control has another type.
        /// </summary>
        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        // Calls open, which shows modal windows one after another, and hands each to answer once it shows.
        public static void AnswerModals(Action open, Action<Form> answer)
        {
            // Forms already handed to answer are skipped, so a second dialog that opens after the
            // first one closes is answered too.
            List<Form> answered = new List<Form>();
            using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer())
            {
                timer.Interval = 50;
                // open blocks while a dialog is shown, but ShowDialog runs its own message loop on
                // this thread, so the timer still ticks and finds the dialog. answer must close
                // the form, or open never returns.
                timer.Tick += delegate
                {
                    Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f.Visible && !answered.Contains(f));
                    if (form != null)
                    {
                        answered.Add(form);
                        answer(form);
                    }
                };
                timer.Start();
                open();
            }
        }

        /// <summary>
        /// The address must be "ip:port", or the Split and Convert.ToInt32 fail. A server given no
        /// players gets Players null rather than an empty list, with NumPlayers 0 and MaxPlayers
        /// 32.
        /// </summary>
        public static MOHAAServer Server(string address, string name, string version, string country, params MOHAAPlayer[] players)
        {
            string[] parts = address.Split(':');
            return new MOHAAServer
            {
                ServerIPAndPort = address,
                ServerIP = parts[0],
                ServerPort = Convert.ToInt32(parts[1]),
                ServerName = name,
                MapName = "obj/obj_team1",
                GameType = "Objective-Match",
                Version = version,
                Status = "Online",
                ServerCountry = country,
                MaxPlayers = 32,
                NumPlayers = players.Length,
                Players = players.Length > 0 ? players.ToList() : null,
            };
        }

        // Shows the servers as the program does after a refresh: the list, then Show All.
        public static DataGridView ShowServers(ServerList serverList, params MOHAAServer[] servers)
        {
            // Show is called only the first time, so a test can call this again on the same
            // window; the reset filter click is what fills the grid from MOHAAServers.
            serverList.MOHAAServers = servers.ToList();
            if (!serverList.Visible)
            {
                serverList.Show();
            }
            Find<Button>(serverList, "resetFilterButton").PerformClick();
            return Find<DataGridView>(serverList, "DataGrid");
        }

        // A click on a grid cell, as the user makes it: the row becomes the selected one, then the
        // program's click handling runs. Row -1 is the column header.
        public static void ClickCell(ServerList serverList, int column, int row)
        {
            if (row >= 0)
            {
                DataGridView grid = Find<DataGridView>(serverList, "DataGrid");
                grid.CurrentCell = grid.Rows[row].Cells[column];
            }
            // The handler gets a null sender, and the event arguments take the column first, then
            // the row.
            serverList.DataGrid_CellContentClick(null, new DataGridViewCellEventArgs(column, row));
        }

        public static List<string> Addresses(ServerList serverList, DataGridView grid)
        {
            // Reads the address column of each row in displayed order; a row whose address cell is
            // empty would make ToString throw.
            return grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[serverList.ipColumn].Value.ToString()).ToList();
        }
    }
}
