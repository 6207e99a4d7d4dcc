/*
 * Main form of a launcher that gathers game server addresses, queries each server, shows the
 * results in a grid and starts the matching game executable to join a chosen server. A full
 * refresh runs off the UI thread: refreshServ_DoWork reloads options and address lists from files
 * and downloads, pulls more addresses from a websocket master service, then hands the addresses to
 * per-address BackgroundWorkers that call queryAServer and append results to MOHAAServers and the
 * grid. The per-refresh counters totalServers, serversQueried and serversOnline are updated by
 * those workers and drive the progress bar and labels. Additions to MOHAAServers and
 * ServerCountries, and log file writes, are taken under _syncObject. Filtering, header sorting and
 * the favorites view rebuild the grid from MOHAAServers through buildUIList, and on close the
 * favorites, column widths, saved passwords and country cache are written beside the executable.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using SuperSocket.ClientEngine;
using WebSocket4Net;
using Microsoft.Win32;
using Newtonsoft.Json;
using MOHQueryLauncher.Classes;
using MOHQueryLauncher.Classes.Helpers;
using MOHQueryLauncher.Classes.Extensions;
using MOHQueryLauncher.Properties;
using System.Diagnostics;

namespace MOHQueryLauncher
{
    /// <summary>
    /// Form whose instance fields hold both the UI controls and the refresh state that the query
    /// workers read and update, so most counters below are plain ints touched from worker threads.
    /// </summary>
    public class ServerList : Form
    {
        /// <summary>
        /// Version tags: parseGameVersion maps a server's version text to AA, SH, BT or PA, and the
        /// same strings fill gameComboBox, choose the executable in startMOHAA and promptForGame,
        /// and key EnableButton and ManipulateCheckbox.
        /// </summary>
        public const string AA = "mohaa";
        /// <summary>
        /// Executable names are joined to MOHAAPath (AA, SH, BT) or MOHPAPath (PA) with a backslash
        /// to form the full launch path.
        /// </summary>
        public const string AABinary = "MOHAA.exe";
        public const string SH = "mohsh";
        public const string SHBinary = "moh_spearhead.exe";
        public const string BT = "mohbt";
        public const string BTBinary = "moh_breakthrough.exe";
        /// <summary>
        /// ALL means no game restriction in gameToQueryOnly; the combo box shows it as the
        /// capitalised text All.
        /// </summary>
        public const string ALL = "all";
        public const string PA = "mohpa";
        public const string PABinary = "mohpa.exe";
        private IContainer components;
        private DataGridView DataGrid;
        private Button refreshButton;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem;
        private MenuStrip menuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem1;
        private ToolStripMenuItem exitToolStripMenuItem;
        private PictureBox bannerImg;
        private ProgressBar progressBar;
        private BackgroundWorker backgroundWorker;
        private Label totalServersLabel;
        private Label numQueriedLabel;
        private ToolStripMenuItem refreshServerListToolStripMenuItem;
        private ToolStripMenuItem optionsToolStripMenuItem;
        private ToolStripMenuItem preferencesToolStripMenuItem;
        private ToolStripMenuItem specifyServersToQueryToolStripMenuItem;
        private DataGridViewImageColumn dataGridViewImageColumn1;
        private System.Windows.Forms.Timer timer;
        private TextBox filterTxt;
        private Label label1;
        private Label label2;
        private Button filterButton;
        private Button resetFilterButton;
        private Button showPlayersButton;
        private Button showFavsButton;
        private Label onlineServerCount;
        private ToolStripMenuItem aboutToolStripMenuItem;
        private ToolStripMenuItem xNullRebornPatchToolStripMenuItem;
        private ToolStripMenuItem checkForUpdatesToolStripMenuItem;
        private DataGridViewImageColumn Favorite;
        private DataGridViewImageColumn CCode;
        private DataGridViewImageColumn GameIco;
        private DataGridViewImageColumn Status;
        private DataGridViewTextBoxColumn ServName;
        private DataGridViewTextBoxColumn IP;
        private DataGridViewTextBoxColumn MapLevel;
        private DataGridViewTextBoxColumn GameType;
        private DataGridViewTextBoxColumn Players;
        private DataGridViewTextBoxColumn Ping;
        private DataGridViewButtonColumn RefreshIndi;
        private DataGridViewButtonColumn Join;
        private DataGridViewButtonColumn JoinWithPass;
        private DataGridViewTextBoxColumn Test;
        private Button copyOnlineAddresses;
        private Button launchMOHAAButton;
        public CheckBox mohaaInstalledCB;
        public CheckBox mohSpearInstalledCB;
        public CheckBox mohBrInstalledCB;
        private Label label3;
        private Button launchMOHSPButton;
        private Button launchMOHBRButton;
        private ComboBox gameComboBox;
        private Label label4;
        private Button copyOfflineButton;
        private Panel panelButtons;
        private ToolStripMenuItem mOHRebornOfficialSiteToolStripMenuItem;
        private Label playersOnlineLabel;
        private Label opLogLabel;
        private RichTextBox logBox;
        private Button launchMOHPAButton;
        public CheckBox mohPaInstalledCB;
        /// <summary>
        /// Separator that queryEachServer puts between raw player lines when it collects them into
        /// one dictionary value; parsePlayers splits on the same string, so both must keep using
        /// this field.
        /// </summary>
        public static string splitString = "FRUGGLEGABLE::::%";
        /// <summary>
        /// Saved per-server passwords, loaded from and saved to serverPasswordsFile as JSON.
        /// </summary>
        public List<ServerPasswords> ServerPasswords = new List<ServerPasswords>();
        /// <summary>
        /// Country cache keyed by ip:port, filled by queryAServer from lookups and persisted as
        /// JSON on close; reads and adds in queryAServer happen under _syncObject because many
        /// query workers use it at once.
        /// </summary>
        public List<ServerCountry> ServerCountries = new List<ServerCountry>();
        /// <summary>
        /// Servers found in the current refresh; replaced with a new list each refresh and appended
        /// to by query workers under _syncObject, and the source for every grid rebuild.
        /// </summary>
        public List<MOHAAServer> MOHAAServers;
        /// <summary>
        /// Per-server query timeout in milliseconds; option field 8 sets it in whole seconds, so 3
        /// gives 3000.
        /// </summary>
        public int queryTimeout = 1500;
        /// <summary>
        /// Auto-refresh interval in minutes; getOptions accepts only values of 5 or more, and
        /// ManipulateTimer converts it to milliseconds.
        /// </summary>
        public int timerCurrentMinutes = 5;
        /// <summary>
        /// 1 keeps the auto-refresh timer running and 0 stops it; option field 4 holding 1 is what
        /// sets this to 0.
        /// </summary>
        public int timerEnabledOption = 1;
        public int showEmptyServers = 1;
        /// <summary>
        /// Row of the last clicked cell, or -1 when a column header was clicked; processClickOnCell
        /// uses -1 to switch to header sorting.
        /// </summary>
        public int selectedGridRow = -1;
        public int waitingOnSocket = 0;
        /// <summary>
        /// Counts completed getOptions passes; the preferences menu refuses to open until it is
        /// above zero, so the dialog edits values that have been loaded.
        /// </summary>
        public int timesThroughGetOptions = 0;
        public int useLogFile = 1;
        public List<MOHAAServer> MOHAAServersFiltered;
        /// <summary>
        /// totalServers, serversQueried, totalPlayers and serversOnline are per-refresh counters
        /// zeroed by resetVarsBeforeServerQuery and updated by queryServer_DoWork; the progress
        /// shown is serversQueried*100/totalServers.
        /// </summary>
        public int totalServers = 0;
        public int totalPlayers = 0;
        public int serversQueried = 0;
        /// <summary>
        /// Server count from the previous refresh; above 100 it switches refreshServers to a
        /// 4-minute throttle instead of 10 seconds.
        /// </summary>
        public int oldCount = 0;
        /// <summary>
        /// Set once launchMOHAA has re-prompted for a game, so a missing executable cannot keep
        /// promptForGame and launchMOHAA calling each other; cleared at each refresh.
        /// </summary>
        public int promptedForGame = 0;
        /// <summary>
        /// Lines written to the log file this session; the session banner is written only while it
        /// is 0.
        /// </summary>
        public int logCount = 0;
        /// <summary>
        /// Header sort directions for country, game icon and status: each click multiplies by -1,
        /// so the first click turns -1 into 1 and sorts ascending, the next sorts descending.
        /// </summary>
        public int countrySort = -1;
        public int iconSort = -1;
        public int statusSort = -1;
        public int showOfflineServers = 0;
        public int manualServersFinished = 0;
        /// <summary>
        /// Chunk size rather than a thread count: queryManualServers sets it to ceil(total/8), and
        /// each of eight chunk workers takes that many addresses.
        /// </summary>
        public int numThreads = 0;
        /// <summary>
        /// Number of addresses in MOHAAManualIPs when the query began; the last chunk worker ends
        /// its range here.
        /// </summary>
        public int totalManualCount = 0;
        public int showPrivateServers = 0;
        public int skipIntro = 0;
        /// <summary>
        /// Set to 1 when devFile exists; it opens the debug tool window, appends a distinct country
        /// list to copied online addresses and keeps the full-refresh throttle at 10 seconds.
        /// </summary>
        public int devDebugMode = 0;
        public int serversOnline = 0;
        public int useQTracker = 0;
        /// <summary>
        /// Install folders; detectMOHAAPath and detectMOHPAPath read them from the registry, then
        /// getOptions replaces them with option fields 0 and 14 when those folders hold the
        /// matching executable.
        /// </summary>
        public string MOHAAPath = "";
        public string MOHPAPath = "";
        public string runningDirectory = "";
        public string addDefaultParams = "";
        public string serverPasswordsFile = "";
        public string serverCountriesFile = "";
        /// <summary>
        /// Command-line prefix built by getOptions from the skip-intro option and option field 7;
        /// launchMOHAA puts it before any connect argument.
        /// </summary>
        public string launchParams = "";
        public string optionsFile = "";
        public string devFile = "";
        public string manualServerListFile = "";
        public string baseServerListFile = "";
        public string qTrackerServersListMOHAAFile = "";
        public string qTrackerServersListMOHSHFile = "";
        public string qTrackerServersListMOHBTFile = "";
        public string qTrackerServersListMOHPAFile = "";
        public string lastUpdatedLog = "";
        public string favoriteServerListFile = "";
        public string servicePath = "";
        public string serviceFile = "";
        /// <summary>
        /// Addresses to query this refresh as ip:port strings, de-duplicated, with favorites kept
        /// at the front so they are queried first.
        /// </summary>
        public List<string> MOHAAManualIPs = new List<string>();
        /// <summary>
        /// Favorite ip:port strings, matched against grid IP cells to pick the star image and
        /// written to favoriteServerListFile on close.
        /// </summary>
        public List<string> MOHAAFavoriteIPs = new List<string>();
        /// <summary>
        /// Time of the last full or single-server refresh, used by the 10-second throttle; both
        /// timestamps start six minutes in the past so the first refresh passes either throttle.
        /// </summary>
        public DateTime lastScan = DateTime.Now.AddMinutes(-6d);
        /// <summary>
        /// Time of the last full refresh, used only by the 4-minute throttle that applies to large
        /// lists.
        /// </summary>
        public DateTime lastScanMinutes = DateTime.Now.AddMinutes(-6d);
        /// <summary>
        /// Connection to the master service, created by queryWebSocketServer_DoWork and polled by
        /// getServers, which sets it back to null once it stops waiting.
        /// </summary>
        public WebSocket websocket;
        private TimeSpan diff;
        public string columnPreferencesFile = "";
        /// <summary>
        /// Grid column indexes; each must equal that column's position in the AddRange call in
        /// InitializeComponent (Favorite 0, CCode 1, Status 2, GameIco 3, IP 5, Players 8, Ping 9,
        /// RefreshIndi 10, Join 11, JoinWithPass 12) and the cell order written by addRecordToGrid.
        /// </summary>
        public int favoriteColumn = 0;
        public int countryColumn = 1;
        public int statusColumn = 2;
        public int gameIconColumn = 3;
        public int ipColumn = 5;
        public int playersColumn = 8;
        public int pingColumn = 9;
        public int refreshColumn = 10;
        public int joinColumn = 11;
        public int joinWithPassColumn = 12;
        public string logFile = "";
        /// <summary>
        /// Version tag that promptForGame reads after the PickGame dialog closes; empty means
        /// nothing is launched.
        /// </summary>
        public string selectedGameToLaunch = "";
        public string gridFont = "";
        public string gridFontColor = "";
        public string starImage = "star_small";
        public string starImageGray = "star_small_gray";
        /// <summary>
        /// Version tag from option field 13, or ALL; it limits which servers queryServer_DoWork
        /// keeps, which tracker lists getOptions loads and which requests websocket_Opened sends.
        /// It stays empty when no options file exists, which keeps every server.
        /// </summary>
        public string gameToQueryOnly = "";
        /// <summary>
        /// Appended after the other launch arguments whenever non-empty; the join-with-password
        /// path clears it before the dialog and after the launch.
        /// </summary>
        public string lastUsedPassword = "";
        /// <summary>
        /// Chunk workers: queryManualServers replaces the first eight on each refresh, and
        /// NoBackgroundWorkersBusy refuses a new refresh while any of these sixteen fields is busy.
        /// The per-address workers they start are not held in any field.
        /// </summary>
        private BackgroundWorker firstIteration = new BackgroundWorker();
        private BackgroundWorker secondIteration = new BackgroundWorker();
        private BackgroundWorker thirdIteration = new BackgroundWorker();
        private BackgroundWorker fourthIteration = new BackgroundWorker();
        private BackgroundWorker fifthIteration = new BackgroundWorker();
        private BackgroundWorker sixthIteration = new BackgroundWorker();
        /// <summary>
        /// Runs startup detection once; refreshServ_DoWork waits for it to go idle before loading
        /// options.
        /// </summary>
        private BackgroundWorker initialLoader = new BackgroundWorker();
        private BackgroundWorker eighthIteration = new BackgroundWorker();
        private BackgroundWorker seventhIteration = new BackgroundWorker();
        private BackgroundWorker Itr9 = new BackgroundWorker();
        private BackgroundWorker Itr10 = new BackgroundWorker();
        private BackgroundWorker Itr11 = new BackgroundWorker();
        private BackgroundWorker Itr12 = new BackgroundWorker();
        private BackgroundWorker Itr13 = new BackgroundWorker();
        private BackgroundWorker Itr14 = new BackgroundWorker();
        private BackgroundWorker Itr15 = new BackgroundWorker();
        private BackgroundWorker Itr16 = new BackgroundWorker();
        /// <summary>
        /// Static lock shared by the query workers for MOHAAServers additions, ServerCountries
        /// reads and writes in queryAServer, and log file appends.
        /// </summary>
        private static readonly object _syncObject = new object();

        public ServerList()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The column AddRange order fixes the index fields above, the timer
        /// starts enabled at 480000 ms (8 minutes) until ManipulateTimer applies the saved
        /// interval, and the refresh button and menu item start disabled until a refresh worker
        /// enables them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            DataGridViewCellStyle dataGridViewCellStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(ServerList));
            this.DataGrid = new DataGridView();
            this.Favorite = new DataGridViewImageColumn();
            this.CCode = new DataGridViewImageColumn();
            this.Status = new DataGridViewImageColumn();
            this.GameIco = new DataGridViewImageColumn();
            this.ServName = new DataGridViewTextBoxColumn();
            this.IP = new DataGridViewTextBoxColumn();
            this.GameType = new DataGridViewTextBoxColumn();
            this.MapLevel = new DataGridViewTextBoxColumn();
            this.Players = new DataGridViewTextBoxColumn();
            this.Ping = new DataGridViewTextBoxColumn();
            this.RefreshIndi = new DataGridViewButtonColumn();
            this.Join = new DataGridViewButtonColumn();
            this.JoinWithPass = new DataGridViewButtonColumn();
            this.refreshButton = new Button();
            this.contextMenuStrip1 = new ContextMenuStrip(this.components);
            this.fileToolStripMenuItem = new ToolStripMenuItem();
            this.menuStrip1 = new MenuStrip();
            this.fileToolStripMenuItem1 = new ToolStripMenuItem();
            this.refreshServerListToolStripMenuItem = new ToolStripMenuItem();
            this.exitToolStripMenuItem = new ToolStripMenuItem();
            this.optionsToolStripMenuItem = new ToolStripMenuItem();
            this.preferencesToolStripMenuItem = new ToolStripMenuItem();
            this.specifyServersToQueryToolStripMenuItem = new ToolStripMenuItem();
            this.aboutToolStripMenuItem = new ToolStripMenuItem();
            this.mOHRebornOfficialSiteToolStripMenuItem = new ToolStripMenuItem();
            this.xNullRebornPatchToolStripMenuItem = new ToolStripMenuItem();
            this.checkForUpdatesToolStripMenuItem = new ToolStripMenuItem();
            this.progressBar = new ProgressBar();
            this.backgroundWorker = new BackgroundWorker();
            this.totalServersLabel = new Label();
            this.numQueriedLabel = new Label();
            this.timer = new System.Windows.Forms.Timer(this.components);
            this.filterTxt = new TextBox();
            this.label1 = new Label();
            this.label2 = new Label();
            this.filterButton = new Button();
            this.resetFilterButton = new Button();
            this.showPlayersButton = new Button();
            this.showFavsButton = new Button();
            this.onlineServerCount = new Label();
            this.Test = new DataGridViewTextBoxColumn();
            this.copyOnlineAddresses = new Button();
            this.mohaaInstalledCB = new CheckBox();
            this.mohSpearInstalledCB = new CheckBox();
            this.mohBrInstalledCB = new CheckBox();
            this.label3 = new Label();
            this.gameComboBox = new ComboBox();
            this.label4 = new Label();
            this.copyOfflineButton = new Button();
            this.panelButtons = new Panel();
            this.launchMOHPAButton = new Button();
            this.opLogLabel = new Label();
            this.logBox = new RichTextBox();
            this.playersOnlineLabel = new Label();
            this.launchMOHBRButton = new Button();
            this.launchMOHSPButton = new Button();
            this.launchMOHAAButton = new Button();
            this.mohPaInstalledCB = new CheckBox();
            this.dataGridViewImageColumn1 = new DataGridViewImageColumn();
            this.bannerImg = new PictureBox();
            ((ISupportInitialize)(this.DataGrid)).BeginInit();
            this.contextMenuStrip1.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.panelButtons.SuspendLayout();
            ((ISupportInitialize)(this.bannerImg)).BeginInit();
            base.SuspendLayout();
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
            this.DataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGrid.Columns.AddRange(new DataGridViewColumn[]
			{
				this.Favorite,
				this.CCode,
				this.Status,
				this.GameIco,
				this.ServName,
				this.IP,
				this.GameType,
				this.MapLevel,
				this.Players,
				this.Ping,
				this.RefreshIndi,
				this.Join,
				this.JoinWithPass
			});
            this.DataGrid.Location = new Point(23, 164);
            this.DataGrid.Name = "DataGrid";
            dataGridViewCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle.BackColor = SystemColors.Control;
            dataGridViewCellStyle.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle.WrapMode = DataGridViewTriState.True;
            this.DataGrid.RowHeadersDefaultCellStyle = dataGridViewCellStyle;
            this.DataGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.DataGrid.Size = new Size(1106, 320);
            this.DataGrid.TabIndex = 0;
            this.DataGrid.CellClick += new DataGridViewCellEventHandler(this.DataGrid_CellClick);
            this.DataGrid.CellDoubleClick += new DataGridViewCellEventHandler(this.DataGrid_CellDoubleClick);
            this.DataGrid.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.DataGrid_ColumnWidthChanged);
            this.DataGrid.SortCompare += new DataGridViewSortCompareEventHandler(this.DataGrid_SortCompare);
            this.Favorite.HeaderText = "Favorite";
            this.Favorite.Name = "Favorite";
            this.Favorite.ReadOnly = true;
            this.Favorite.Width = 50;
            this.CCode.HeaderText = "Country";
            this.CCode.Name = "CCode";
            this.CCode.ReadOnly = true;
            this.CCode.Resizable = DataGridViewTriState.True;
            this.CCode.SortMode = DataGridViewColumnSortMode.Automatic;
            this.CCode.Width = 50;
            this.Status.HeaderText = "Status";
            this.Status.Image = Resources.online;
            this.Status.Name = "Status";
            this.Status.ReadOnly = true;
            this.Status.SortMode = DataGridViewColumnSortMode.Automatic;
            this.Status.Width = 50;
            this.GameIco.HeaderText = "Game";
            this.GameIco.Name = "GameIco";
            this.GameIco.ReadOnly = true;
            this.GameIco.Resizable = DataGridViewTriState.True;
            this.GameIco.SortMode = DataGridViewColumnSortMode.Automatic;
            this.GameIco.Width = 50;
            this.ServName.HeaderText = "Name";
            this.ServName.Name = "ServName";
            this.ServName.ReadOnly = true;
            this.ServName.Width = 185;
            this.IP.HeaderText = "IP Address";
            this.IP.Name = "IP";
            this.IP.ReadOnly = true;
            this.IP.Width = 150;
            this.GameType.HeaderText = "Game Type";
            this.GameType.Name = "GameType";
            this.GameType.ReadOnly = true;
            this.GameType.Width = 90;
            this.MapLevel.HeaderText = "Map";
            this.MapLevel.Name = "MapLevel";
            this.MapLevel.ReadOnly = true;
            this.MapLevel.Width = 90;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.Players.DefaultCellStyle = dataGridViewCellStyle2;
            this.Players.HeaderText = "Players";
            this.Players.Name = "Players";
            this.Players.ReadOnly = true;
            this.Players.Width = 75;
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.Ping.DefaultCellStyle = dataGridViewCellStyle3;
            this.Ping.HeaderText = "Ping";
            this.Ping.Name = "Ping";
            this.Ping.ReadOnly = true;
            this.Ping.Width = 50;
            this.RefreshIndi.HeaderText = "Refresh";
            this.RefreshIndi.Name = "RefreshIndi";
            this.RefreshIndi.ReadOnly = true;
            this.RefreshIndi.Resizable = DataGridViewTriState.True;
            this.RefreshIndi.Width = 75;
            this.Join.HeaderText = "Join";
            this.Join.Name = "Join";
            this.Join.ReadOnly = true;
            this.Join.Text = "Join Server";
            this.Join.Width = 50;
            this.JoinWithPass.HeaderText = "Join w/ Pass";
            this.JoinWithPass.Name = "JoinWithPass";
            this.JoinWithPass.Resizable = DataGridViewTriState.True;
            this.JoinWithPass.Width = 75;
            this.refreshButton.Enabled = false;
            this.refreshButton.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.refreshButton.Location = new Point(990, 12);
            this.refreshButton.Name = "refreshButton";
            this.refreshButton.Size = new Size(119, 40);
            this.refreshButton.TabIndex = 3;
            this.refreshButton.Text = "&Refresh";
            this.refreshButton.UseVisualStyleBackColor = true;
            this.refreshButton.Click += new EventHandler(this.refreshButton_Click);
            this.contextMenuStrip1.Items.AddRange(new ToolStripItem[]
			{
				this.fileToolStripMenuItem
			});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new Size(93, 26);
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new Size(92, 22);
            this.fileToolStripMenuItem.Text = "File";
            this.menuStrip1.BackColor = Color.WhiteSmoke;
            this.menuStrip1.Items.AddRange(new ToolStripItem[]
			{
				this.fileToolStripMenuItem1,
				this.optionsToolStripMenuItem,
				this.aboutToolStripMenuItem
			});
            this.menuStrip1.Location = new Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new Size(1151, 29);
            this.menuStrip1.TabIndex = 3;
            this.menuStrip1.Text = "menuStrip1";
            this.fileToolStripMenuItem1.DropDownItems.AddRange(new ToolStripItem[]
			{
				this.refreshServerListToolStripMenuItem,
				this.exitToolStripMenuItem
			});
            this.fileToolStripMenuItem1.Font = new Font("Segoe UI", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.fileToolStripMenuItem1.Name = "fileToolStripMenuItem1";
            this.fileToolStripMenuItem1.Size = new Size(46, 25);
            this.fileToolStripMenuItem1.Text = "&File";
            this.refreshServerListToolStripMenuItem.Enabled = false;
            this.refreshServerListToolStripMenuItem.Name = "refreshServerListToolStripMenuItem";
            this.refreshServerListToolStripMenuItem.Size = new Size(210, 26);
            this.refreshServerListToolStripMenuItem.Text = "&Refresh Server List";
            this.refreshServerListToolStripMenuItem.Click += new EventHandler(this.refreshServerListToolStripMenuItem_Click);
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new Size(210, 26);
            this.exitToolStripMenuItem.Text = "&Exit";
            this.exitToolStripMenuItem.Click += new EventHandler(this.exitToolStripMenuItem_Click);
            this.optionsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[]
			{
				this.preferencesToolStripMenuItem,
				this.specifyServersToQueryToolStripMenuItem
			});
            this.optionsToolStripMenuItem.Font = new Font("Segoe UI", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
            this.optionsToolStripMenuItem.Size = new Size(77, 25);
            this.optionsToolStripMenuItem.Text = "&Options";
            this.preferencesToolStripMenuItem.Name = "preferencesToolStripMenuItem";
            this.preferencesToolStripMenuItem.Size = new Size(251, 26);
            this.preferencesToolStripMenuItem.Text = "&Preferences";
            this.preferencesToolStripMenuItem.Click += new EventHandler(this.preferencesToolStripMenuItem_Click);
            this.specifyServersToQueryToolStripMenuItem.Name = "specifyServersToQueryToolStripMenuItem";
            this.specifyServersToQueryToolStripMenuItem.Size = new Size(251, 26);
            this.specifyServersToQueryToolStripMenuItem.Text = "&Specify Servers to Query";
            this.specifyServersToQueryToolStripMenuItem.Click += new EventHandler(this.specifyServersToQueryToolStripMenuItem_Click);
            this.aboutToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[]
			{
				this.mOHRebornOfficialSiteToolStripMenuItem,
				this.xNullRebornPatchToolStripMenuItem,
				this.checkForUpdatesToolStripMenuItem
			});
            this.aboutToolStripMenuItem.Font = new Font("Segoe UI", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new Size(64, 25);
            this.aboutToolStripMenuItem.Text = "A&bout";
            this.mOHRebornOfficialSiteToolStripMenuItem.Name = "mOHRebornOfficialSiteToolStripMenuItem";
            this.mOHRebornOfficialSiteToolStripMenuItem.Size = new Size(318, 26);
            this.mOHRebornOfficialSiteToolStripMenuItem.Text = "&MOH Reborn Official Site";
            this.mOHRebornOfficialSiteToolStripMenuItem.Click += new EventHandler(this.mOHRebornOfficialSiteToolStripMenuItem_Click);
            this.xNullRebornPatchToolStripMenuItem.Name = "xNullRebornPatchToolStripMenuItem";
            this.xNullRebornPatchToolStripMenuItem.Size = new Size(318, 26);
            this.xNullRebornPatchToolStripMenuItem.Text = "&X-Null Reborn Patch Development";
            this.xNullRebornPatchToolStripMenuItem.Click += new EventHandler(this.xNullRebornPatchToolStripMenuItem_Click);
            this.checkForUpdatesToolStripMenuItem.Name = "checkForUpdatesToolStripMenuItem";
            this.checkForUpdatesToolStripMenuItem.Size = new Size(318, 26);
            this.checkForUpdatesToolStripMenuItem.Text = "Check for &Updates";
            this.checkForUpdatesToolStripMenuItem.Click += new EventHandler(this.checkForUpdatesToolStripMenuItem_Click);
            this.progressBar.ForeColor = Color.Green;
            this.progressBar.Location = new Point(3, 28);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new Size(981, 23);
            this.progressBar.TabIndex = 2;
            this.backgroundWorker.DoWork += new DoWorkEventHandler(this.backgroundWorker_DoWork);
            this.totalServersLabel.AutoSize = true;
            this.totalServersLabel.Location = new Point(0, 12);
            this.totalServersLabel.Name = "totalServersLabel";
            this.totalServersLabel.Size = new Size(73, 13);
            this.totalServersLabel.TabIndex = 1;
            this.totalServersLabel.Text = "Total Servers:";
            this.numQueriedLabel.AutoSize = true;
            this.numQueriedLabel.Location = new Point(2, 55);
            this.numQueriedLabel.Name = "numQueriedLabel";
            this.numQueriedLabel.Size = new Size(0, 13);
            this.numQueriedLabel.TabIndex = 7;
            this.timer.Enabled = true;
            this.timer.Interval = 480000;
            this.timer.Tick += new EventHandler(this.timer_Tick);
            this.filterTxt.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.filterTxt.Location = new Point(690, 73);
            this.filterTxt.Name = "filterTxt";
            this.filterTxt.Size = new Size(212, 26);
            this.filterTxt.TabIndex = 7;
            this.filterTxt.TextChanged += new EventHandler(this.filterTxt_TextChanged);
            this.label1.AutoSize = true;
            this.label1.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.label1.Location = new Point(686, 53);
            this.label1.Name = "label1";
            this.label1.Size = new Size(92, 20);
            this.label1.TabIndex = 6;
            this.label1.Text = "Search For:";
            this.label2.AutoSize = true;
            this.label2.Location = new Point(717, 102);
            this.label2.Name = "label2";
            this.label2.Size = new Size(173, 13);
            this.label2.TabIndex = 10;
            this.label2.Text = "(Player Names, Server Names, Etc)";
            this.filterButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.filterButton.Location = new Point(998, 73);
            this.filterButton.Name = "filterButton";
            this.filterButton.Size = new Size(111, 28);
            this.filterButton.TabIndex = 9;
            this.filterButton.Text = "&Filter";
            this.filterButton.UseVisualStyleBackColor = true;
            this.filterButton.Click += new EventHandler(this.filterButton_Click);
            this.resetFilterButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.resetFilterButton.Location = new Point(945, 127);
            this.resetFilterButton.Name = "resetFilterButton";
            this.resetFilterButton.Size = new Size(164, 28);
            this.resetFilterButton.TabIndex = 15;
            this.resetFilterButton.Text = "Show &All";
            this.resetFilterButton.UseVisualStyleBackColor = true;
            this.resetFilterButton.Click += new EventHandler(this.resetFilterButton_Click);
            this.showPlayersButton.Enabled = false;
            this.showPlayersButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.showPlayersButton.Location = new Point(3, 72);
            this.showPlayersButton.Name = "showPlayersButton";
            this.showPlayersButton.Size = new Size(193, 29);
            this.showPlayersButton.TabIndex = 4;
            this.showPlayersButton.Text = "&Show Players in Server";
            this.showPlayersButton.UseVisualStyleBackColor = true;
            this.showPlayersButton.Click += new EventHandler(this.showPlayersButton_Click);
            this.showFavsButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.showFavsButton.Location = new Point(775, 127);
            this.showFavsButton.Name = "showFavsButton";
            this.showFavsButton.Size = new Size(164, 28);
            this.showFavsButton.TabIndex = 14;
            this.showFavsButton.Text = "S&how Favorites Only";
            this.showFavsButton.UseVisualStyleBackColor = true;
            this.showFavsButton.Click += new EventHandler(this.showFavsButton_Click);
            this.onlineServerCount.AutoSize = true;
            this.onlineServerCount.Location = new Point(168, 55);
            this.onlineServerCount.Name = "onlineServerCount";
            this.onlineServerCount.Size = new Size(0, 13);
            this.onlineServerCount.TabIndex = 12;
            this.Test.HeaderText = "Column1";
            this.Test.Name = "Test";
            this.copyOnlineAddresses.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.copyOnlineAddresses.Location = new Point(202, 72);
            this.copyOnlineAddresses.Name = "copyOnlineAddresses";
            this.copyOnlineAddresses.Size = new Size(193, 28);
            this.copyOnlineAddresses.TabIndex = 5;
            this.copyOnlineAddresses.Text = "&Copy Online Addresses";
            this.copyOnlineAddresses.UseVisualStyleBackColor = true;
            this.copyOnlineAddresses.Click += new EventHandler(this.copyOnlineAddresses_Click);
            this.mohaaInstalledCB.AutoSize = true;
            this.mohaaInstalledCB.Enabled = false;
            this.mohaaInstalledCB.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.mohaaInstalledCB.Location = new Point(160, 31);
            this.mohaaInstalledCB.Name = "mohaaInstalledCB";
            this.mohaaInstalledCB.Size = new Size(123, 24);
            this.mohaaInstalledCB.TabIndex = 17;
            this.mohaaInstalledCB.Text = "Allied Assault";
            this.mohaaInstalledCB.UseVisualStyleBackColor = true;
            this.mohSpearInstalledCB.AutoSize = true;
            this.mohSpearInstalledCB.Enabled = false;
            this.mohSpearInstalledCB.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.mohSpearInstalledCB.Location = new Point(309, 31);
            this.mohSpearInstalledCB.Name = "mohSpearInstalledCB";
            this.mohSpearInstalledCB.Size = new Size(107, 24);
            this.mohSpearInstalledCB.TabIndex = 18;
            this.mohSpearInstalledCB.Text = "Spearhead";
            this.mohSpearInstalledCB.UseVisualStyleBackColor = true;
            this.mohBrInstalledCB.AutoSize = true;
            this.mohBrInstalledCB.Enabled = false;
            this.mohBrInstalledCB.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.mohBrInstalledCB.Location = new Point(442, 31);
            this.mohBrInstalledCB.Name = "mohBrInstalledCB";
            this.mohBrInstalledCB.Size = new Size(125, 24);
            this.mohBrInstalledCB.TabIndex = 19;
            this.mohBrInstalledCB.Text = "Breakthrough";
            this.mohBrInstalledCB.UseVisualStyleBackColor = true;
            this.label3.AutoSize = true;
            this.label3.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.label3.Location = new Point(19, 31);
            this.label3.Name = "label3";
            this.label3.Size = new Size(135, 20);
            this.label3.TabIndex = 16;
            this.label3.Text = "Games Detected:";
            this.gameComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.gameComboBox.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.gameComboBox.FormattingEnabled = true;
            this.gameComboBox.Location = new Point(912, 73);
            this.gameComboBox.Name = "gameComboBox";
            this.gameComboBox.Size = new Size(80, 28);
            this.gameComboBox.TabIndex = 8;
            this.label4.AutoSize = true;
            this.label4.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.label4.Location = new Point(908, 53);
            this.label4.Name = "label4";
            this.label4.Size = new Size(57, 20);
            this.label4.TabIndex = 24;
            this.label4.Text = "Game:";
            this.copyOfflineButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.copyOfflineButton.Location = new Point(401, 72);
            this.copyOfflineButton.Name = "copyOfflineButton";
            this.copyOfflineButton.Size = new Size(193, 28);
            this.copyOfflineButton.TabIndex = 25;
            this.copyOfflineButton.Text = "Copy &Offline Addresses";
            this.copyOfflineButton.UseVisualStyleBackColor = true;
            this.copyOfflineButton.Click += new EventHandler(this.copyOfflineButton_Click);
            this.panelButtons.Controls.Add(this.launchMOHPAButton);
            this.panelButtons.Controls.Add(this.opLogLabel);
            this.panelButtons.Controls.Add(this.logBox);
            this.panelButtons.Controls.Add(this.playersOnlineLabel);
            this.panelButtons.Controls.Add(this.progressBar);
            this.panelButtons.Controls.Add(this.refreshButton);
            this.panelButtons.Controls.Add(this.copyOfflineButton);
            this.panelButtons.Controls.Add(this.totalServersLabel);
            this.panelButtons.Controls.Add(this.label4);
            this.panelButtons.Controls.Add(this.numQueriedLabel);
            this.panelButtons.Controls.Add(this.gameComboBox);
            this.panelButtons.Controls.Add(this.filterTxt);
            this.panelButtons.Controls.Add(this.launchMOHBRButton);
            this.panelButtons.Controls.Add(this.filterButton);
            this.panelButtons.Controls.Add(this.launchMOHSPButton);
            this.panelButtons.Controls.Add(this.label1);
            this.panelButtons.Controls.Add(this.label2);
            this.panelButtons.Controls.Add(this.resetFilterButton);
            this.panelButtons.Controls.Add(this.showPlayersButton);
            this.panelButtons.Controls.Add(this.showFavsButton);
            this.panelButtons.Controls.Add(this.launchMOHAAButton);
            this.panelButtons.Controls.Add(this.onlineServerCount);
            this.panelButtons.Controls.Add(this.copyOnlineAddresses);
            this.panelButtons.Location = new Point(20, 493);
            this.panelButtons.Name = "panelButtons";
            this.panelButtons.Size = new Size(1117, 253);
            this.panelButtons.TabIndex = 26;
            this.launchMOHPAButton.Enabled = false;
            this.launchMOHPAButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.launchMOHPAButton.Image = Resources.pacific_assault;
            this.launchMOHPAButton.ImageAlign = ContentAlignment.TopLeft;
            this.launchMOHPAButton.Location = new Point(523, 115);
            this.launchMOHPAButton.Name = "launchMOHPAButton";
            this.launchMOHPAButton.Size = new Size(170, 42);
            this.launchMOHPAButton.TabIndex = 29;
            this.launchMOHPAButton.Text = "Play MOH&PA";
            this.launchMOHPAButton.UseVisualStyleBackColor = true;
            this.launchMOHPAButton.Click += new EventHandler(this.launchMOHPAButton_Click);
            this.opLogLabel.AutoSize = true;
            this.opLogLabel.Location = new Point(3, 162);
            this.opLogLabel.Name = "opLogLabel";
            this.opLogLabel.Size = new Size(82, 13);
            this.opLogLabel.TabIndex = 28;
            this.opLogLabel.Text = "Operations Log:";
            this.logBox.Location = new Point(5, 178);
            this.logBox.Name = "logBox";
            this.logBox.ReadOnly = true;
            this.logBox.ScrollBars = RichTextBoxScrollBars.ForcedBoth;
            this.logBox.Size = new Size(1095, 68);
            this.logBox.TabIndex = 27;
            this.logBox.Text = "";
            this.playersOnlineLabel.AutoSize = true;
            this.playersOnlineLabel.Location = new Point(472, 55);
            this.playersOnlineLabel.Name = "playersOnlineLabel";
            this.playersOnlineLabel.Size = new Size(0, 13);
            this.playersOnlineLabel.TabIndex = 26;
            this.launchMOHBRButton.Enabled = false;
            this.launchMOHBRButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.launchMOHBRButton.Image = Resources.mohbr;
            this.launchMOHBRButton.ImageAlign = ContentAlignment.TopLeft;
            this.launchMOHBRButton.Location = new Point(347, 115);
            this.launchMOHBRButton.Name = "launchMOHBRButton";
            this.launchMOHBRButton.Size = new Size(170, 42);
            this.launchMOHBRButton.TabIndex = 13;
            this.launchMOHBRButton.Text = "Play MOH&BT";
            this.launchMOHBRButton.UseVisualStyleBackColor = true;
            this.launchMOHBRButton.Click += new EventHandler(this.launchMOHBRButton_Click);
            this.launchMOHSPButton.Enabled = false;
            this.launchMOHSPButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.launchMOHSPButton.Image = Resources.mohsp;
            this.launchMOHSPButton.ImageAlign = ContentAlignment.TopLeft;
            this.launchMOHSPButton.Location = new Point(174, 115);
            this.launchMOHSPButton.Name = "launchMOHSPButton";
            this.launchMOHSPButton.Size = new Size(167, 42);
            this.launchMOHSPButton.TabIndex = 12;
            this.launchMOHSPButton.Text = "Play MO&HSH";
            this.launchMOHSPButton.UseVisualStyleBackColor = true;
            this.launchMOHSPButton.Click += new EventHandler(this.launchMOHSPButton_Click);
            this.launchMOHAAButton.Enabled = false;
            this.launchMOHAAButton.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.launchMOHAAButton.Image = Resources.moh;
            this.launchMOHAAButton.ImageAlign = ContentAlignment.TopLeft;
            this.launchMOHAAButton.Location = new Point(3, 115);
            this.launchMOHAAButton.Name = "launchMOHAAButton";
            this.launchMOHAAButton.Size = new Size(165, 42);
            this.launchMOHAAButton.TabIndex = 11;
            this.launchMOHAAButton.Text = "Play &MOHAA";
            this.launchMOHAAButton.UseVisualStyleBackColor = true;
            this.launchMOHAAButton.Click += new EventHandler(this.launchMOHAAButton_Click);
            this.mohPaInstalledCB.AutoSize = true;
            this.mohPaInstalledCB.Enabled = false;
            this.mohPaInstalledCB.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.mohPaInstalledCB.Location = new Point(594, 31);
            this.mohPaInstalledCB.Name = "mohPaInstalledCB";
            this.mohPaInstalledCB.Size = new Size(131, 24);
            this.mohPaInstalledCB.TabIndex = 27;
            this.mohPaInstalledCB.Text = "Pacific Assault";
            this.mohPaInstalledCB.UseVisualStyleBackColor = true;
            this.dataGridViewImageColumn1.HeaderText = "Status";
            this.dataGridViewImageColumn1.Image = Resources.online;
            this.dataGridViewImageColumn1.Name = "dataGridViewImageColumn1";
            this.dataGridViewImageColumn1.ReadOnly = true;
            this.dataGridViewImageColumn1.SortMode = DataGridViewColumnSortMode.Automatic;
            this.dataGridViewImageColumn1.Width = 50;
            this.bannerImg.Image = Resources.background_v2_query;
            this.bannerImg.Location = new Point(23, 61);
            this.bannerImg.Name = "bannerImg";
            this.bannerImg.Size = new Size(1106, 107);
            this.bannerImg.SizeMode = PictureBoxSizeMode.StretchImage;
            this.bannerImg.TabIndex = 4;
            this.bannerImg.TabStop = false;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            this.AutoScroll = true;
            this.BackColor = Color.White;
            base.ClientSize = new Size(1151, 748);
            base.Controls.Add(this.mohPaInstalledCB);
            base.Controls.Add(this.panelButtons);
            base.Controls.Add(this.label3);
            base.Controls.Add(this.mohBrInstalledCB);
            base.Controls.Add(this.mohSpearInstalledCB);
            base.Controls.Add(this.mohaaInstalledCB);
            base.Controls.Add(this.bannerImg);
            base.Controls.Add(this.menuStrip1);
            base.Controls.Add(this.DataGrid);
            base.Icon = (Icon)componentResourceManager.GetObject("$this.Icon");
            base.MainMenuStrip = this.menuStrip1;
            base.Name = "ServerList";
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Medal of Honor: Query Launcher";
            base.FormClosing += new FormClosingEventHandler(this.ServerList_FormClosing);
            base.Load += new EventHandler(this.ServerList_Load);
            base.Resize += new EventHandler(this.ServerList_Resize);
            ((ISupportInitialize)(this.DataGrid)).EndInit();
            this.contextMenuStrip1.ResumeLayout(false);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.panelButtons.ResumeLayout(false);
            this.panelButtons.PerformLayout();
            ((ISupportInitialize)(this.bannerImg)).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// File paths must be set before anything reads files or logs. initialLoader runs registry
        /// detection, the update check and the single-instance check in the background while
        /// refreshServers starts straight away; the refresh worker blocks until initialLoader is
        /// idle, so the detected install folders are in place before getOptions can replace them.
        /// </summary>
        public void ServerList_Load(object sender, EventArgs e)
        {
            this.setConfigFilePaths();
            base.WindowState = FormWindowState.Maximized;
            this.initialLoader = new BackgroundWorker();
            this.initialLoader.DoWork += new DoWorkEventHandler(this.initialLoader_DoWork);
            this.initialLoader.RunWorkerAsync();
            this.refreshServers();
        }

        /// <summary>
        /// Copies each Online server's ip:port, one per CRLF line, from MOHAAServers rather than
        /// from the grid, so servers hidden by a filter are included. When the result is empty
        /// nothing is copied and no dialog appears.
        /// </summary>
        private void copyOnlineAddresses_Click(object sender, EventArgs e)
        {
            string text = "";
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0)
            {
                foreach (MOHAAServer current in this.MOHAAServers)
                {
                    if (current.Status == "Online")
                    {
                        text = text + current.ServerIPAndPort + "\r\n";
                    }
                }
                // In debug mode the distinct ServerCountry values are appended after the
                // addresses, one per line.
                if (this.devDebugMode == 1)
                {
                    var query =
                        (from o in this.MOHAAServers
                         select new
                         {
                             CountryName = o.ServerCountry
                         }).Distinct();
                    foreach (var current2 in query.ToList())
                    {
                        text = text + current2.CountryName + "\r\n";
                    }
                }
            }
            if (text != string.Empty)
            {
                Clipboard.SetText(text);
                success success = new success("Online server IP addresses have been copied to the clipboard!");
                success.ShowDialog();
            }
        }

        /// <summary>
        /// Same as copyOnlineAddresses_Click but takes every server whose Status is not Online,
        /// which includes those queryAServer marks Offline.
        /// </summary>
        private void copyOfflineButton_Click(object sender, EventArgs e)
        {
            string text = "";
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0)
            {
                foreach (MOHAAServer current in this.MOHAAServers)
                {
                    if (current.Status != "Online")
                    {
                        text = text + current.ServerIPAndPort + "\r\n";
                    }
                }
            }
            if (text != string.Empty)
            {
                Clipboard.SetText(text);
                success success = new success("Offline server IP addresses have been copied to the clipboard!");
                success.ShowDialog();
            }
        }

        private void mOHRebornOfficialSiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Process.Start("http://mohreborn.com");
        }

        /// <summary>
        /// Launch buttons start the game with no connect argument; SH, AA and BT run from MOHAAPath
        /// while PA runs from MOHPAPath.
        /// </summary>
        private void launchMOHSPButton_Click(object sender, EventArgs e)
        {
            this.launchMOHAA(this.MOHAAPath + "\\" + SHBinary, "");
        }

        private void launchMOHAAButton_Click(object sender, EventArgs e)
        {
            this.launchMOHAA(this.MOHAAPath + "\\" + AABinary, "");
        }

        private void launchMOHBRButton_Click(object sender, EventArgs e)
        {
            this.launchMOHAA(this.MOHAAPath + "\\" + BTBinary, "");
        }

        private void launchMOHPAButton_Click(object sender, EventArgs e)
        {
            this.launchMOHAA(this.MOHPAPath + "\\" + PABinary, "");
        }

        public void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            base.Close();
        }

        /// <summary>
        /// Forwards to processClickOnCell, the same handler CellClick uses.
        /// </summary>
        public void DataGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            this.processClickOnCell(e);
        }

        public void refreshButton_Click(object sender, EventArgs e)
        {
            this.refreshServers();
        }

        private void showPlayersButton_Click(object sender, EventArgs e)
        {
            this.showPlayersDiag();
        }

        /// <summary>
        /// Reads the IP cell of the first selected cell's row and looks that address up in
        /// MOHAAServers; First throws if the row's address is not in the list.
        /// </summary>
        public void showPlayersDiag()
        {
            int rowIndex = this.DataGrid.SelectedCells[0].RowIndex;
            string serverIP = this.DataGrid.Rows[rowIndex].Cells[this.ipColumn].Value.ToString();
            MOHAAServer server = (from c in this.MOHAAServers
                                       where c.ServerIPAndPort == serverIP
                                       select c).First<MOHAAServer>();
            if (!server.Players.ToString().StartsWith("0"))
            {
                ShowPlayers showPlayers = new ShowPlayers(server);
                showPlayers.ShowDialog();
                return;
            }
            this.noPlayersInServerMsg();
        }

        /// <summary>
        /// Clearing the search box restores the list limited to the game shown in the combo box,
        /// without needing the Filter button.
        /// </summary>
        private void filterTxt_TextChanged(object sender, EventArgs e)
        {
            if (this.filterTxt.Text == string.Empty)
            {
                string filter = this.gameComboBox.Text;
                this.resetListWithDefault(filter);
            }
        }

        /// <summary>
        /// Favorites are rewritten only when at least one exists; removeFavorite deletes the file
        /// when the last one goes, so an empty list leaves no file. Column widths, passwords and
        /// the country cache are saved next, the last two only when their lists are non-empty.
        /// </summary>
        private void ServerList_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.MOHAAFavoriteIPs.Count > 0)
            {
                if (File.Exists(this.favoriteServerListFile))
                {
                    File.Delete(this.favoriteServerListFile);
                }
                using (StreamWriter streamWriter = new StreamWriter(this.favoriteServerListFile))
                {
                    foreach (string current in this.MOHAAFavoriteIPs)
                    {
                        streamWriter.WriteLine(current);
                    }
                }
            }
            this.saveColumnPreferences();
            this.saveServerPasswords(this.serverPasswordsFile);
            this.saveServerCountries(this.serverCountriesFile);
        }

        /// <summary>
        /// Writes all column widths as one comma-separated line, e.g.
        /// 50,50,50,50,185,150,90,90,75,50,75,50,75 for the designer defaults; getOptions applies
        /// it only when the field count equals the column count. Runs on every width change as well
        /// as on close.
        /// </summary>
        private void saveColumnPreferences()
        {
            if (this.columnPreferencesFile != string.Empty)
            {
                if (File.Exists(this.columnPreferencesFile))
                {
                    File.Delete(this.columnPreferencesFile);
                }
                string text = "";
                for (int i = 0; i < this.DataGrid.Columns.Count; i++)
                {
                    if (i == 0)
                    {
                        text += this.DataGrid.Columns[i].Width.ToString();
                    }
                    else
                    {
                        text = text + "," + this.DataGrid.Columns[i].Width.ToString();
                    }
                }
                File.WriteAllText(this.columnPreferencesFile, text);
            }
        }

        /// <summary>
        /// Shows only servers whose ip:port is in MOHAAFavoriteIPs; when either list is empty it
        /// does nothing and the grid keeps its current rows.
        /// </summary>
        private void showFavsButton_Click(object sender, EventArgs e)
        {
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0 && this.MOHAAFavoriteIPs != null && this.MOHAAFavoriteIPs.Count > 0)
            {
                List<MOHAAServer> servs = (from c in this.MOHAAServers
                                           where c != null && this.MOHAAFavoriteIPs.Contains(c.ServerIPAndPort)
                                           select c).ToList<MOHAAServer>();
                this.buildUIList(servs);
            }
        }

        private void refreshServerListToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.refreshServers();
        }

        /// <summary>
        /// The Options dialog receives this form, and getOptions reloads the file after it closes
        /// so new settings apply at once. Until the first getOptions pass has completed, the dialog
        /// is refused with a wait message.
        /// </summary>
        private void preferencesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.timesThroughGetOptions > 0)
            {
                Options options = new Options(this);
                options.ShowDialog();
                this.getOptions();
                return;
            }
            MessageBox.Show("Please wait 10 seconds to ensure the current options are loaded successfully before making changes to your configuration.", "Hold On", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// After the manual address dialog closes a refresh starts, subject to the same busy check
        /// and throttle as the refresh button.
        /// </summary>
        private void specifyServersToQueryToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ManualAdd manualAdd = new ManualAdd(this);
            manualAdd.ShowDialog();
            this.refreshServers();
        }

        /// <summary>
        /// Auto-refresh goes through the same throttle, so a tick soon after a manual refresh only
        /// shows the wait message.
        /// </summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            this.refreshServers();
        }

        /// <summary>
        /// Text match is case-insensitive for map, server name, game type and player names, and an
        /// exact substring match for IP and ip:port. With All selected the version is ignored;
        /// otherwise the server's Version must also contain the selected tag. Example: searching
        /// bob with SH selected keeps SH servers with a player named Bobby. Nothing happens when no
        /// servers are loaded or no game is selected.
        /// </summary>
        private void filterButton_Click(object sender, EventArgs e)
        {
            string filter = this.filterTxt.Text.ToLower();
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0 && this.gameComboBox.Items.Count > 0 && this.gameComboBox.SelectedItem != null && this.gameComboBox.SelectedItem.ToString() != string.Empty)
            {
                string selectedGame = this.gameComboBox.SelectedItem.ToString();
                if (selectedGame == "All")
                {
                    List<MOHAAServer> servs = (from c in this.MOHAAServers
                                               where (c.MapName != null && c.MapName.ToLower().Contains(filter)) || (c.ServerName != null && c.ServerName.ToLower().Contains(filter)) || (c.ServerIP != null && c.ServerIP.Contains(filter)) || (c.ServerIPAndPort != null && c.ServerIPAndPort.Contains(filter)) || (c.Players != null && c.Players.Any((MOHAAPlayer l) => l.PlayerName.ToLower().Contains(filter))) || (c.GameType != null && c.GameType.ToLower().Contains(filter))
                                               select c).ToList<MOHAAServer>();
                    this.buildUIList(servs);
                    return;
                }
                List<MOHAAServer> servs2 = (from c in this.MOHAAServers
                                            where (((c.MapName != null && c.MapName.ToLower().Contains(filter)) || (c.ServerName != null && c.ServerName.ToLower().Contains(filter)) || (c.ServerIP != null && c.ServerIP.Contains(filter)) || (c.ServerIPAndPort != null && c.ServerIPAndPort.Contains(filter)) || (c.Players != null && c.Players.Any((MOHAAPlayer l) => l.PlayerName.ToLower().Contains(filter))) || (c.GameType != null && c.GameType.ToLower().Contains(filter))) && c.Version.ToLower().Contains(selectedGame))
                                            select c).ToList<MOHAAServer>();
                this.buildUIList(servs2);
            }
        }

        /// <summary>
        /// An empty filter rebuilds the grid from every server in MOHAAServers.
        /// </summary>
        private void resetFilterButton_Click(object sender, EventArgs e)
        {
            this.resetListWithDefault("");
        }

        /// <summary>
        /// Header double-clicks (row -1) are ignored. The IP copy is wrapped because clipboard
        /// access can throw, and a failure there still lets the player check below run.
        /// </summary>
        private void DataGrid_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                try
                {
                    int rowIndex = this.DataGrid.SelectedCells[0].RowIndex;
                    string text = this.DataGrid.Rows[rowIndex].Cells[this.ipColumn].Value.ToString();
                    Clipboard.SetText(text);
                }
                catch (Exception)
                {
                }
                // The Players cell holds text such as 3/16; hasPlayersInServer decides between the
                // players dialog and the no-players message.
                string playerCount = this.DataGrid.Rows[e.RowIndex].Cells[this.playersColumn].Value.ToString();
                if (this.hasPlayersInServer(playerCount))
                {
                    this.showPlayersDiag();
                    return;
                }
                this.noPlayersInServerMsg();
            }
        }

        private void noPlayersInServerMsg()
        {
            MessageBox.Show("There are no players in the server.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        private void DataGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            this.processClickOnCell(e);
        }

        /// <summary>
        /// Row clicks act on the clicked column: Join launches, Refresh requeries one server in
        /// place, Favorite toggles the star and Join w/ Pass asks for a password first. Header
        /// clicks (row -1) run the custom sorts for country, game icon and status, rebuilding the
        /// grid from MOHAAServers. The show-players button is enabled or disabled on every row
        /// click, whichever column was hit.
        /// </summary>
        private void processClickOnCell(DataGridViewCellEventArgs e)
        {
            this.selectedGridRow = e.RowIndex;
            if (this.selectedGridRow >= 0)
            {
                string playerCount = this.DataGrid.Rows[e.RowIndex].Cells[this.playersColumn].Value.ToString();
                if (this.hasPlayersInServer(playerCount))
                {
                    this.showPlayersButton.Enabled = true;
                }
                else
                {
                    this.showPlayersButton.Enabled = false;
                }
                if (e.ColumnIndex == this.joinColumn)
                {
                    if (e.RowIndex >= 0)
                    {
                        this.startMOHAA(e.RowIndex);
                        return;
                    }
                }
                else
                {
                    if (e.ColumnIndex == this.refreshColumn)
                    {
                        if (e.RowIndex >= 0)
                        {
                            // A single-server refresh shares lastScan with full refreshes, so it
                            // is refused within 10 seconds of either.
                            if (this.getDateDifferenceInSeconds() >= 10)
                            {
                                this.lastScan = DateTime.Now;
                                int row2 = e.RowIndex;
                                if (this.DataGrid.Rows[row2].Cells[this.ipColumn].Value != null)
                                {
                                    string serverIP = this.DataGrid.Rows[row2].Cells[this.ipColumn].Value.ToString();
                                    // Runs on the UI thread and can take up to the query timeout
                                    // plus four 1000 ms ping attempts before returning.
                                    MOHAAServer server = this.queryAServer(serverIP);
                                    // The old row is removed and the new result inserted at the
                                    // same index; if the server is now offline with
                                    // showOfflineServers 0, or empty with showEmptyServers 0,
                                    // addRecordToGrid inserts nothing and the row disappears.
                                    this.DataGrid.Rows.RemoveAt(row2);
                                    this.getStarImage(server);
                                    this.addRecordToGrid(server, row2);
                                    return;
                                }
                            }
                            else
                            {
                                this.plsWait(10, "seconds");
                                return;
                            }
                        }
                    }
                    else
                    {
                        if (e.ColumnIndex == this.favoriteColumn)
                        {
                            if (e.RowIndex >= 0)
                            {
                                int n = e.RowIndex;
                                string item = this.DataGrid.Rows[n].Cells[this.ipColumn].Value.ToString();
                                // Toggle: an address that is not yet a favorite gets the gold star
                                // and is added; otherwise the grey star is shown and it is
                                // removed.
                                if (!this.MOHAAFavoriteIPs.Contains(item))
                                {
                                    this.DataGrid.Rows[n].Cells[this.favoriteColumn].Value = Resources.star_small;
                                    this.AddFavorite(item);
                                    return;
                                }
                                this.DataGrid.Rows[n].Cells[this.favoriteColumn].Value = Resources.star_small_grey;
                                this.removeFavorite(this.DataGrid.Rows[n].Cells[this.ipColumn].Value.ToString());
                                return;
                            }
                        }
                        else
                        {
                            if (e.ColumnIndex == this.joinWithPassColumn)
                            {
                                int rowIndex = e.RowIndex;
                                string serverIp = "";
                                if (this.DataGrid.Rows[rowIndex].Cells[this.ipColumn].Value != null)
                                {
                                    serverIp = this.DataGrid.Rows[rowIndex].Cells[this.ipColumn].Value.ToString();
                                }
                                // Cleared before the modal dialog so only a value set while it is
                                // open reaches launchMOHAA, and cleared again after launching so
                                // later plain joins send no password.
                                this.lastUsedPassword = string.Empty;
                                ServerPassword spw = new ServerPassword(this, serverIp);
                                spw.ShowDialog();
                                // Any result but Cancel goes on to launch the row's server.
                                if (spw.DialogResult != DialogResult.Cancel)
                                {
                                    this.startMOHAA(rowIndex);
                                    this.lastUsedPassword = string.Empty;
                                    return;
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Reached for header clicks: selectedGridRow was just set from e.RowIndex, so this
                // holds whenever the click was on row -1.
                if (this.selectedGridRow == -1)
                {
                    if (e.ColumnIndex == this.countryColumn)
                    {
                        // Flip the direction first: starting from -1, the first click sorts
                        // ascending and the second descending.
                        this.countrySort *= -1;
                        if (this.countrySort > 0)
                        {
                            List<MOHAAServer> servs = (from c in this.MOHAAServers
                                                       orderby c.ServerCountry
                                                       select c).ToList<MOHAAServer>();
                            this.buildUIList(servs);
                        }
                        else
                        {
                            List<MOHAAServer> servs2 = (from c in this.MOHAAServers
                                                        orderby c.ServerCountry descending
                                                        select c).ToList<MOHAAServer>();
                            this.buildUIList(servs2);
                        }
                    }
                    if (e.ColumnIndex == this.gameIconColumn)
                    {
                        this.iconSort *= -1;
                        if (this.iconSort > 0)
                        {
                            List<MOHAAServer> servs3 = (from c in this.MOHAAServers
                                                        orderby c.Version
                                                        select c).ToList<MOHAAServer>();
                            this.buildUIList(servs3);
                        }
                        else
                        {
                            List<MOHAAServer> servs4 = (from c in this.MOHAAServers
                                                        orderby c.Version descending
                                                        select c).ToList<MOHAAServer>();
                            this.buildUIList(servs4);
                        }
                    }
                    if (e.ColumnIndex == this.statusColumn)
                    {
                        this.statusSort *= -1;
                        if (this.statusSort > 0)
                        {
                            List<MOHAAServer> servs5 = (from c in this.MOHAAServers
                                                        orderby c.Status
                                                        select c).ToList<MOHAAServer>();
                            this.buildUIList(servs5);
                            return;
                        }
                        List<MOHAAServer> servs6 = (from c in this.MOHAAServers
                                                    orderby c.Status descending
                                                    select c).ToList<MOHAAServer>();
                        this.buildUIList(servs6);
                    }
                }
            }
        }

        /// <summary>
        /// Picks the executable from the Version of the MOHAAServers entry matching the row's IP
        /// cell; an unrecognised or empty version falls back to the AA executable, and an address
        /// missing from MOHAAServers asks the user to pick the game instead.
        /// </summary>
        private void startMOHAA(int row)
        {
            if (this.DataGrid.Rows[row].Cells[this.ipColumn].Value != null)
            {
                string binaryPath = "";
                string ConnectTo = this.DataGrid.Rows[row].Cells[this.ipColumn].Value.ToString();
                MOHAAServer server = (
                    from c in this.MOHAAServers
                    where c.ServerIPAndPort == ConnectTo
                    select c).FirstOrDefault<MOHAAServer>();
                if (server != null)
                {
                    string version = server.Version;
                    if (version != null)
                    {
                        if (version == AA)
                        {
                            binaryPath = MOHAAPath + "\\" + AABinary;
                            this.launchMOHAA(binaryPath, ConnectTo);
                            return;
                        }
                        if (version == SH)
                        {
                            binaryPath = MOHAAPath + "\\" + SHBinary;
                            this.launchMOHAA(binaryPath, ConnectTo);
                            return;
                        }
                        if (version == BT)
                        {
                            binaryPath = MOHAAPath + "\\" + BTBinary;
                            this.launchMOHAA(binaryPath, ConnectTo);
                            return;
                        }
                        if (version == PA)
                        {
                            binaryPath = MOHPAPath + "\\" + PABinary;
                            this.launchMOHAA(binaryPath, ConnectTo);
                            return;
                        }
                    }
                    binaryPath = MOHAAPath + "\\" + AABinary;
                    this.launchMOHAA(binaryPath, ConnectTo);
                    return;
                }
                this.promptForGame(ConnectTo);
            }
        }

        /// <summary>
        /// Builds the argument string as launchParams, then +connect and the address when one is
        /// given, then a space and lastUsedPassword when set. Example: launchParams "+set
        /// cl_playintro 0 +set ui_console 1 " and address &lt;ip&gt;:12203 give "+set cl_playintro
        /// 0 +set ui_console 1 +connect &lt;ip&gt;:12203". The working directory is the PA folder
        /// only when the path equals MOHPAPath plus the PA executable, otherwise the AA folder.
        /// </summary>
        private void launchMOHAA(string mohBinaryPath, string ConnectTo = "")
        {
            if (File.Exists(mohBinaryPath))
            {
                ProcessStartInfo processStartInfo = new ProcessStartInfo();
                if (mohBinaryPath == MOHPAPath + "\\" + PABinary)
                {
                    processStartInfo.WorkingDirectory = MOHPAPath;
                }
                else
                {
                    processStartInfo.WorkingDirectory = MOHAAPath;
                }
                processStartInfo.FileName = mohBinaryPath;
                if (ConnectTo != string.Empty)
                {
                    processStartInfo.Arguments = this.launchParams + "+connect " + ConnectTo;
                    if (this.lastUsedPassword != string.Empty)
                    {
                        processStartInfo.Arguments = processStartInfo.Arguments + " " + this.lastUsedPassword;
                    }
                }
                else
                {
                    processStartInfo.Arguments = this.launchParams;
                    if (this.lastUsedPassword != string.Empty)
                    {
                        processStartInfo.Arguments = processStartInfo.Arguments + " " + this.lastUsedPassword;
                    }
                }
                Process.Start(processStartInfo);
                return;
            }
            // A missing executable re-prompts only once per refresh; promptedForGame stops
            // promptForGame and launchMOHAA from calling each other again when the picked game is
            // missing too.
            MessageBox.Show("Unable to find an exact binary match for server type. Please pick the game you want to try launching.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            if (this.promptedForGame == 0)
            {
                this.promptedForGame = 1;
                this.promptForGame(ConnectTo);
            }
        }

        /// <summary>
        /// Shows PickGame modally and maps selectedGameToLaunch to an executable path, defaulting
        /// to AA for an unknown tag; an empty selection launches nothing.
        /// </summary>
        private void promptForGame(string ConnectTo)
        {
            string binaryPath = "";
            PickGame pickGame = new PickGame(this);
            pickGame.ShowDialog();
            if (this.selectedGameToLaunch != string.Empty)
            {
                if (this.selectedGameToLaunch == AA)
                {
                    binaryPath = this.MOHAAPath + "\\" + AABinary;
                }
                else if (this.selectedGameToLaunch == SH)
                {
                    binaryPath = this.MOHAAPath + "\\" + SHBinary;
                }
                else if (this.selectedGameToLaunch == BT)
                {
                    binaryPath = this.MOHAAPath + "\\" + BTBinary;
                }
                else if (this.selectedGameToLaunch == PA)
                {
                    binaryPath = this.MOHPAPath + "\\" + PABinary;
                }
                else
                {
                    binaryPath = this.MOHAAPath + "\\" + AABinary;
                }
                this.launchMOHAA(binaryPath, ConnectTo);
            }
        }

        private void xNullRebornPatchToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Process.Start("http://x-null.net");
        }

        /// <summary>
        /// Above 1159 by 782 pixels the grid and banner stretch to width-55 and the button panel
        /// sits 300 pixels above the bottom; e.g. a 1920 by 1080 window gives a 1865 by 615 grid
        /// and the panel at y 780. Smaller windows get the designer sizes.
        /// </summary>
        private void ServerList_Resize(object sender, EventArgs e)
        {
            Size size = base.Size;
            int height = size.Height;
            int width = size.Width;
            if (height > 782 && width > 1159)
            {
                this.bannerImg.Width = width - 55;
                this.panelButtons.Location = new Point(20, height - 300);
                this.DataGrid.Size = new Size(width - 55, height - 465);
            }
            else
            {
                this.bannerImg.Width = 1106;
                this.panelButtons.Location = new Point(20, 493);
                this.DataGrid.Size = new Size(1106, 320);
            }
            // In the Normal window state the width test sets AutoScroll and then the height test
            // sets it again, so the final value follows the height alone.
            if (base.WindowState == FormWindowState.Normal)
            {
                if (width < 1159)
                {
                    this.AutoScroll = true;
                }
                else
                {
                    this.AutoScroll = false;
                }
                if (height < 782)
                {
                    this.AutoScroll = true;
                    return;
                }
                this.AutoScroll = false;
            }
        }

        /// <summary>
        /// Saves on every width change, including those applied by getOptions while it loads the
        /// saved widths.
        /// </summary>
        private void DataGrid_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            this.saveColumnPreferences();
        }

        /// <summary>
        /// Startup work off the UI thread: registry detection of both install folders, the master
        /// service address, the single-instance check, and an update check with argument 1, which
        /// hides its informational dialogs and also refreshes the cached server lists.
        /// </summary>
        private void initialLoader_DoWork(object sender, DoWorkEventArgs e)
        {
            this.detectMOHAAPath();
            this.detectMOHPAPath();
            this.getServicePath();
            this.checkDuplicates();
            this.checkForUpdates(1);
        }

        /// <summary>
        /// Chunk 0 covers indexes 0 up to numThreads.
        /// </summary>
        private void firstIteration_DoWork(object sender, DoWorkEventArgs e)
        {
            this.queryManualServersInIterations(0, this.numThreads);
        }

        /// <summary>
        /// Last chunk: end is first numThreads*(iteration+1) and then has totalManualCount minus
        /// end added, which leaves end equal to totalManualCount. Example: 50 addresses give
        /// numThreads 7, so chunk 7 covers index 49 up to 50.
        /// </summary>
        private void lastIteration_DoWork(object sender, DoWorkEventArgs e)
        {
            int iteration = (int)e.Argument;
            int end = this.numThreads * (iteration + 1);
            end += this.totalManualCount - end;
            this.queryManualServersInIterations(this.numThreads * iteration, end);
        }

        /// <summary>
        /// Middle chunks: iteration k covers indexes numThreads*k up to numThreads*(k+1); with
        /// numThreads 7, chunk 3 covers 21 up to 28.
        /// </summary>
        private void genItr_DoWork(object sender, DoWorkEventArgs e)
        {
            int iteration = (int)e.Argument;
            this.queryManualServersInIterations(this.numThreads * iteration, this.numThreads * (iteration + 1));
        }

        /// <summary>
        /// Creates the socket and wires its handlers before Open, so the open and message events
        /// reach websocket_Opened and websocketClient_MessageReceived. getServers watches the
        /// socket's state to decide when this step is done; an exception here shows a message box.
        /// </summary>
        private void queryWebSocketServer_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                this.websocket = new WebSocket(this.servicePath, "", null, null, "", "", WebSocketVersion.None);
                this.websocket.Error += new EventHandler<SuperSocket.ClientEngine.ErrorEventArgs>(this.websocketClient_Error);
                this.websocket.Opened += new EventHandler(this.websocket_Opened);
                this.websocket.MessageReceived += new EventHandler<MessageReceivedEventArgs>(this.websocketClient_MessageReceived);
                this.websocket.Open();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Runs once per address on its own BackgroundWorker. Public addresses are always queried;
        /// addresses that only pass the generic validator are queried only with showPrivateServers
        /// 1; anything else is dropped by taking one off both serversQueried and totalServers, so
        /// with the increment below a dropped address lowers the total without counting as queried.
        /// A kept server is added to MOHAAServers and the grid only when gameToQueryOnly is empty,
        /// ALL or equal to its Version.
        /// </summary>
        private void queryServer_DoWork(object sender, DoWorkEventArgs e)
        {
            string address = e.Argument.ToString();
            string ip = "";
            string port = "";
            // An address without a colon leaves ip and port empty and goes straight to the
            // validation branches below.
            if (address.IndexOf(':') != -1)
            {
                string[] parts = address.Split(new char[] { ':' });
                ip = parts[0];
                port = parts[1];
            }

            try
            {
                if (ValidationHelper.IsValidIP(ip) && ValidationHelper.IsValidPort(port))
                {
                    MOHAAServer server = this.queryAServer(address);
                    // A non-empty name means the server answered, so it counts as online whether
                    // or not the game filter then keeps it.
                    if (server.ServerName != null && server.ServerName != string.Empty)
                    {
                        AddToOnlineServers();
                    }
                    if (this.gameToQueryOnly != string.Empty)
                    {
                        if (this.gameToQueryOnly == ALL || server.Version == this.gameToQueryOnly)
                        {
                            lock (_syncObject)
                            {
                                this.MOHAAServers.Add(server);
                            }
                            this.AddToTotalPlayersOnline(server.NumPlayers);
                            this.AddServerRecordDataGrid(server);
                        }
                    }
                    else
                    {
                        // gameToQueryOnly is empty here, which happens when no options file was
                        // read.
                        if (this.gameToQueryOnly == string.Empty)
                        {
                            lock (_syncObject)
                            {
                                this.MOHAAServers.Add(server);
                            }
                            this.AddToTotalPlayersOnline(server.NumPlayers);
                            this.AddServerRecordDataGrid(server);
                        }
                    }
                }
                else
                {
                    // Covers addresses that fail IsValidIP but pass genericIPValidator; they are
                    // queried only when showPrivateServers is 1.
                    if (ValidationHelper.genericIPValidator(ip) && ValidationHelper.IsValidPort(port))
                    {
                        if (this.showPrivateServers == 1)
                        {
                            MOHAAServer server = this.queryAServer(address);
                            if (server.ServerName != null && server.ServerName != string.Empty)
                            {
                                AddToOnlineServers();
                            }
                            if (this.gameToQueryOnly != string.Empty)
                            {
                                if (this.gameToQueryOnly == ALL || server.Version == this.gameToQueryOnly)
                                {
                                    lock (_syncObject)
                                    {
                                        this.MOHAAServers.Add(server);
                                    }
                                    this.AddToTotalPlayersOnline(server.NumPlayers);
                                    this.AddServerRecordDataGrid(server);
                                }
                            }
                            else
                            {
                                if (this.gameToQueryOnly == string.Empty)
                                {
                                    lock (_syncObject)
                                    {
                                        this.MOHAAServers.Add(server);
                                    }
                                    this.AddToTotalPlayersOnline(server.NumPlayers);
                                    this.AddServerRecordDataGrid(server);
                                }
                            }
                        }
                        else
                        {
                            SubtractToServersQueried();
                            SubtractToTotalServers();
                        }
                    }
                    else
                    {
                        SubtractToServersQueried();
                        SubtractToTotalServers();
                    }
                }
            }
            catch (Exception ex)
            {
                this.writeToLogfile(string.Concat(new object[]
				{
					"Failed to query ",
					address,
					" due to an exception. Error: ",
					ex,
					"\n"
				}), 0);
            }
            // Counted even when the query threw, so the progress can still reach 100 percent.
            AddToServersQueried();
            if (this.totalServers != 0)
            {
                // The division is done in integers before the double conversion, e.g. 7 of 9 gives
                // 700/9 = 77; reaching 100 enables Filter and logs completion.
                double percentage = this.serversQueried * 100 / this.totalServers;
                int percent = (int)Math.Floor(percentage);
                if (percent > 100)
                {
                    percent = 100;
                }
                if (percent == 100)
                {
                    this.EnableButton("filter");
                    this.writeToLogfile("Queried all " + this.totalServers + " Medal of Honor servers!\n", 1);
                }
                this.ManipulateProgressBarPercentage(percent);
            }
            else
            {
                this.ManipulateProgressBarPercentage(0);
            }
            this.SetTotalServersToQueryText("Querying " + this.totalServers + " Server(s)");
            this.SetQueriedServersText("Queried " + this.serversQueried.ToString() + " Server(s)");
            this.SetTotalOnlineServersText("Servers Online and Shown By Options: " + this.serversOnline.ToString());
            this.SetTotalPlayersOnline("Total Players Online: " + this.totalPlayers.ToString());
        }

        /// <summary>
        /// Polls every 200 ms until at least one server is queried, totalServers is non-zero and
        /// serversQueried has reached it, updating the progress bar (capped at 99 while looping)
        /// and the labels, then sets 100.
        /// </summary>
        private void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            while (this.serversQueried == 0 || (this.totalServers == 0 || this.serversQueried < this.totalServers))
            {
                Thread.Sleep(200);
                if (this.totalServers != 0)
                {
                    int num = this.serversQueried * 100 / this.totalServers;
                    if (num > 100)
                    {
                        num = 99;
                    }
                    this.ManipulateProgressBarPercentage(num);
                    this.SetQueriedServersText("Queried " + this.serversQueried.ToString() + " Server(s)");
                    this.SetTotalServersToQueryText("Querying " + this.totalServers.ToString() + " Server(s)");
                    this.SetTotalOnlineServersText("Servers Online and Shown By Options: " + this.serversOnline.ToString());
                }
            }
            this.ManipulateProgressBarPercentage(100);
        }

        /// <summary>
        /// Refresh pipeline on a worker thread: disable Filter, check connectivity, wait for
        /// initialLoader, reload options and address lists, fetch master-service addresses for up
        /// to about 15 seconds, then start the queries and re-enable refresh. The order matters:
        /// getOptions rebuilds MOHAAManualIPs, getServers adds to it, and queryManualServers takes
        /// its count as totalServers. Without internet the refresh button and menu item stay as
        /// refreshServers left them, disabled.
        /// </summary>
        private void refreshServ_DoWork(object sender, DoWorkEventArgs e)
        {
            this.EnableButton("filterdisable");
            if (this.CheckForInternetConnection())
            {
                while (this.initialLoader.IsBusy)
                {
                    Thread.Sleep(1000);
                }
                this.getOptions();
                this.getServers();
                this.queryManualServers();
                this.EnableButton("refreshServers");
                this.EnableButton("refreshServersMenuItem");
                return;
            }
            MessageBox.Show("Unable to connect to the internet!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }

        /// <summary>
        /// All data files live beside the executable in the application base directory. The
        /// presence of devFile alone turns on debug mode and opens the debug tool window, and the
        /// log file is rotated last, before anything has logged.
        /// </summary>
        private void setConfigFilePaths()
        {
            this.runningDirectory = AppDomain.CurrentDomain.BaseDirectory;
            this.optionsFile = this.runningDirectory + "\\options.txt";
            this.manualServerListFile = this.runningDirectory + "\\servers.txt";
            this.baseServerListFile = this.runningDirectory + "\\base_server_list.txt";
            this.qTrackerServersListMOHAAFile = this.runningDirectory + "\\qtracker_server_list_mohaa.txt";
            this.qTrackerServersListMOHSHFile = this.runningDirectory + "\\qtracker_server_list_mohsh.txt";
            this.qTrackerServersListMOHBTFile = this.runningDirectory + "\\qtracker_server_list_mohbt.txt";
            this.qTrackerServersListMOHPAFile = this.runningDirectory + "\\qtracker_server_list_mohpa.txt";
            this.lastUpdatedLog = this.runningDirectory + "\\updateLog.txt";
            this.favoriteServerListFile = this.runningDirectory + "\\favservers.txt";
            this.serviceFile = this.runningDirectory + "\\service_address.txt";
            this.columnPreferencesFile = this.runningDirectory + "\\column_prefs.txt";
            this.logFile = this.runningDirectory + "\\logfile.txt";
            this.devFile = this.runningDirectory + "\\telnetra2014isthemantosavetheworld.txt";
            this.serverPasswordsFile = this.runningDirectory + "\\entered_serverpasswords.bin";
            this.serverCountriesFile = this.runningDirectory + "\\server_countries.bin";
            if (File.Exists(this.devFile))
            {
                this.devDebugMode = 1;
                QueryServerDebugTool queryServerDebugTool = new QueryServerDebugTool(this);
                queryServerDebugTool.Show();
            }
            this.logFileCheck();
        }

        /// <summary>
        /// Rotates the log once it passes 20971520 bytes (20 x 1024 x 1024) by renaming it with a
        /// timestamp prefix; the next write starts a new file.
        /// </summary>
        private void logFileCheck()
        {
            if (File.Exists(this.logFile))
            {
                FileInfo fileInfo = new FileInfo(this.logFile);
                long length = fileInfo.Length;
                if (length > 20971520L)
                {
                    string newName = DateTime.Now.ToString("MM_dd_yyyy_HH_mm_s");
                    File.Move(this.logFile, this.runningDirectory + "\\" + newName + "_logfile.txt");
                }
            }
        }

        private void getServicePath()
        {
            if (File.Exists(this.serviceFile))
            {
                int num = 0;
                string text = "";
                StreamReader streamReader = new StreamReader(this.serviceFile);
                while ((text = streamReader.ReadLine()) != null)
                {
                    if (text.IndexOf("ws://") != -1 && text.Length > 10)
                    {
                        num++;
                        this.servicePath = text.Trim();
                    }
                }
                if (num == 0)
                {
                    this.servicePath = "ws://master.x-null.net:8080/";
                }
                streamReader.Close();
                return;
            }
            this.servicePath = "ws://master.x-null.net:8080/";
        }

        /// <summary>
        /// Counts processes with this process's name; more than one, this one included, shows an
        /// error and closes the form.
        /// </summary>
        private void checkDuplicates()
        {
            if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1)
            {
                MessageBox.Show("Only one instance of this program can be run at a time!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                base.Close();
            }
        }

        /// <summary>
        /// Parses options.txt as one comma-separated line: 0 AA install folder, 1 skip intro, 2
        /// refresh minutes, 3 show empty, 4 timer off, 5 show offline, 6 show private, 7 extra
        /// launch params, 8 timeout seconds, 9 log file, 10 tracker lists, 11 grid font, 12 grid
        /// colour, 13 game to query, 14 PA install folder. It then rebuilds MOHAAManualIPs from
        /// favorites, servers.txt, the base list and the tracker lists, and applies column widths
        /// and the timer. A non-numeric numeric field throws; the catch shows the error and the
        /// rest, including the pass-counter increment, is skipped.
        /// </summary>
        public void getOptions()
        {
            this.writeToLogfile("Loading saved options...", 1);
            try
            {
                // Reset first because the skip-intro and extra-params fields append to it below.
                this.launchParams = "";
                if (File.Exists(this.optionsFile))
                {
                    string input = File.ReadAllText(this.optionsFile);
                    string[] array = input.Split(new char[]
					{
						','
					});
                    // The folder is taken only when the AA executable exists in it, so a stale
                    // path keeps the registry value.
                    if (this.insideArrayBounds(0, array) && array[0] != string.Empty && File.Exists(array[0] + "\\" + AABinary))
                    {
                        this.MOHAAPath = array[0];
                    }
                    if (this.insideArrayBounds(1, array) && array[1] == "1")
                    {
                        this.skipIntro = 1;
                        this.launchParams += "+set cl_playintro 0 +set ui_console 1 ";
                    }
                    else
                    {
                        this.skipIntro = 0;
                    }
                    // Values under 5 are ignored and the previous interval stays.
                    if (this.insideArrayBounds(2, array) && array[2] != string.Empty && array[2] != null && Convert.ToInt32(array[2]) >= 5)
                    {
                        this.timerCurrentMinutes = Convert.ToInt32(array[2]);
                    }
                    if (this.insideArrayBounds(3, array) && array[3] != string.Empty && array[3] != null && Convert.ToInt32(array[3]) == 0)
                    {
                        this.showEmptyServers = 0;
                    }
                    else
                    {
                        this.showEmptyServers = 1;
                    }
                    // A 1 here disables the timer by setting timerEnabledOption to 0.
                    if (this.insideArrayBounds(4, array) && array[4] != string.Empty && array[4] != null && Convert.ToInt32(array[4]) == 1)
                    {
                        this.timerEnabledOption = 0;
                    }
                    else
                    {
                        this.timerEnabledOption = 1;
                    }
                    if (this.insideArrayBounds(5, array) && array[5] != string.Empty && array[5] != null && Convert.ToInt32(array[5]) == 1)
                    {
                        this.showOfflineServers = 1;
                    }
                    else
                    {
                        this.showOfflineServers = 0;
                    }
                    if (this.insideArrayBounds(6, array) && array[6] != string.Empty && array[6] != null && Convert.ToInt32(array[6]) == 1)
                    {
                        this.showPrivateServers = 1;
                    }
                    else
                    {
                        this.showPrivateServers = 0;
                    }
                    if (this.insideArrayBounds(7, array) && array[7] != string.Empty && array[7] != null)
                    {
                        this.addDefaultParams = array[7];
                        this.launchParams = this.launchParams + array[7] + " ";
                    }
                    else
                    {
                        this.addDefaultParams = "";
                    }
                    // isInteger guards the conversion here; zero or a negative value keeps the
                    // current timeout.
                    if (this.insideArrayBounds(8, array) && ValidationHelper.isInteger(array[8]))
                    {
                        int num = Convert.ToInt32(array[8]);
                        if (num > 0)
                        {
                            this.queryTimeout = num * 1000;
                        }
                    }
                    if (this.insideArrayBounds(9, array) && array[9] != string.Empty && array[9] != null && Convert.ToInt32(array[9]) == 1)
                    {
                        this.useLogFile = 1;
                    }
                    else
                    {
                        this.useLogFile = 0;
                    }
                    if (this.insideArrayBounds(10, array) && array[10] != string.Empty && array[10] != null && Convert.ToInt32(array[10]) == 1)
                    {
                        this.useQTracker = 1;
                    }
                    else
                    {
                        this.useQTracker = 0;
                    }
                    if (this.insideArrayBounds(11, array) && array[11] != string.Empty && array[11] != null)
                    {
                        this.gridFont = array[11];
                        // The font text is stored with colons in place of commas because the
                        // options file itself is comma-separated; they are swapped back before
                        // FontConverter parses it, e.g. Arial: 12pt becomes Arial, 12pt.
                        string font = this.gridFont.Replace(':', ',');
                        System.Drawing.FontConverter fc = new System.Drawing.FontConverter();
                        System.Drawing.Font f = fc.ConvertFromString(font) as System.Drawing.Font;
                        this.ManipulateGridFont(f);
                    }
                    if (this.insideArrayBounds(12, array) && array[12] != string.Empty && array[12] != null)
                    {
                        this.gridFontColor = array[12];
                        // Stored as the colour's signed ARGB integer.
                        System.Drawing.Color color = System.Drawing.Color.FromArgb(Convert.ToInt32(this.gridFontColor));
                        this.ManipulateGridFontColor(color);
                    }
                    if (this.insideArrayBounds(13, array) && array[13] != string.Empty && array[13] != null)
                    {
                        this.gameToQueryOnly = array[13];
                    }
                    if (this.insideArrayBounds(14, array) && array[14] != string.Empty && array[14] != null && File.Exists(array[14] + "\\" + PABinary))
                    {
                        this.MOHPAPath = array[14];
                    }
                    // Empty becomes ALL only on this path; with no options file gameToQueryOnly
                    // stays empty.
                    if (this.gameToQueryOnly == string.Empty)
                    {
                        this.gameToQueryOnly = ALL;
                    }
                    if (this.gameToQueryOnly != ALL)
                    {
                        this.AddItemToComboBox("clear");
                        this.AddItemToComboBox(this.gameToQueryOnly);
                    }
                }
                // Runs even without an options file, so detected installs still enable their
                // launch buttons.
                this.checkBoxesGamesInstalled();
                // Favorites load first and are inserted at the front of MOHAAManualIPs, so they
                // are queried before addresses from the other sources.
                if (File.Exists(this.favoriteServerListFile))
                {
                    string text = "";
                    StreamReader streamReader = new StreamReader(this.favoriteServerListFile);
                    while ((text = streamReader.ReadLine()) != null)
                    {
                        this.AddFavorite(text.Trim());
                        this.addManualServerToList(text.Trim(), true);
                    }
                    streamReader.Close();
                }
                if (File.Exists(this.serverPasswordsFile))
                {
                    this.getServerPasswords(this.serverPasswordsFile);
                }
                if (File.Exists(this.serverCountriesFile))
                {
                    this.getServerCountries(this.serverCountriesFile);
                }
                if (File.Exists(this.manualServerListFile))
                {
                    string text2 = "";
                    StreamReader streamReader2 = new StreamReader(this.manualServerListFile);
                    while ((text2 = streamReader2.ReadLine()) != null)
                    {
                        this.addManualServerToList(text2.Trim(), false);
                    }
                    streamReader2.Close();
                }
                // The base list is used only when its cache file already exists; it is
                // re-downloaded into that file before reading, and getBaseList returns the old
                // contents when the download fails, so the file keeps its last good list.
                if (File.Exists(this.baseServerListFile))
                {
                    File.WriteAllText(this.baseServerListFile, this.getBaseList());
                    string text3 = "";
                    StreamReader streamReader3 = new StreamReader(this.baseServerListFile);
                    while ((text3 = streamReader3.ReadLine()) != null)
                    {
                        this.addManualServerToList(text3.Trim(), false);
                    }
                    streamReader3.Close();
                }
                // Each tracker list is read only with useQTracker 1, when gameToQueryOnly allows
                // that game, and when its cache file exists; an empty cache is filled by a
                // download first.
                if (File.Exists(this.qTrackerServersListMOHAAFile) && this.useQTracker == 1 && (this.gameToQueryOnly == ALL || this.gameToQueryOnly == AA))
                {
                    if (this.fileEmpty(this.qTrackerServersListMOHAAFile))
                    {
                        File.WriteAllText(this.qTrackerServersListMOHAAFile, this.getQTrackerMOHAAServerList());
                    }
                    string text4 = "";
                    StreamReader streamReader4 = new StreamReader(this.qTrackerServersListMOHAAFile);
                    while ((text4 = streamReader4.ReadLine()) != null)
                    {
                        this.addManualServerToList(text4.Trim(), false);
                    }
                    streamReader4.Close();
                }
                if (File.Exists(this.qTrackerServersListMOHSHFile) && this.useQTracker == 1 && (this.gameToQueryOnly == ALL || this.gameToQueryOnly == SH))
                {
                    if (this.fileEmpty(this.qTrackerServersListMOHSHFile))
                    {
                        File.WriteAllText(this.qTrackerServersListMOHSHFile, this.getQTrackerMOHSHServerList());
                    }
                    string text5 = "";
                    StreamReader streamReader5 = new StreamReader(this.qTrackerServersListMOHSHFile);
                    while ((text5 = streamReader5.ReadLine()) != null)
                    {
                        this.addManualServerToList(text5.Trim(), false);
                    }
                    streamReader5.Close();
                }
                if (File.Exists(this.qTrackerServersListMOHBTFile) && this.useQTracker == 1 && (this.gameToQueryOnly == ALL || this.gameToQueryOnly == BT))
                {
                    if (this.fileEmpty(this.qTrackerServersListMOHBTFile))
                    {
                        File.WriteAllText(this.qTrackerServersListMOHBTFile, this.getQTrackerMOHBTServerList());
                    }
                    string text6 = "";
                    StreamReader streamReader6 = new StreamReader(this.qTrackerServersListMOHBTFile);
                    while ((text6 = streamReader6.ReadLine()) != null)
                    {
                        this.addManualServerToList(text6.Trim(), false);
                    }
                    streamReader6.Close();
                }
                if (File.Exists(this.qTrackerServersListMOHPAFile) && this.useQTracker == 1 && (this.gameToQueryOnly == ALL || this.gameToQueryOnly == PA))
                {
                    if (this.fileEmpty(this.qTrackerServersListMOHPAFile))
                    {
                        File.WriteAllText(this.qTrackerServersListMOHPAFile, this.getQTrackerMOHPAServerList());
                    }
                    string text7 = "";
                    StreamReader streamReader7 = new StreamReader(this.qTrackerServersListMOHPAFile);
                    while ((text7 = streamReader7.ReadLine()) != null)
                    {
                        this.addManualServerToList(text7.Trim(), false);
                    }
                    streamReader7.Close();
                }
                if (File.Exists(this.columnPreferencesFile))
                {
                    string input2 = File.ReadAllText(this.columnPreferencesFile);
                    string[] array2 = input2.Split(new char[]
					{
						','
					});
                    // Widths are applied only when the saved count matches the current column
                    // count, so a file from a layout with a different number of columns is
                    // ignored.
                    if (array2.Length == this.DataGrid.Columns.Count)
                    {
                        for (int i = 0; i < this.DataGrid.Columns.Count; i++)
                        {
                            if (ValidationHelper.isInteger(array2[i]))
                            {
                                this.ManipulateColumnWidth(Convert.ToInt32(array2[i]), i);
                            }
                        }
                    }
                }
                // Timer settings are applied last and the pass counter increments, which unlocks
                // the preferences menu.
                this.ManipulateTimer();
                this.timesThroughGetOptions++;
            }
            catch (Exception ex)
            {
                MessageBox.Show("There was a problem retrieving all options!\n\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Replaces ServerPasswords with the JSON list in the file; an empty or missing file leaves
        /// the current list, and a parse failure shows an error and also leaves it.
        /// </summary>
        private void getServerPasswords(string serverPasswordsFile)
        {
            if (!this.fileEmpty(serverPasswordsFile))
            {
                try
                {
                    using (StreamReader streamReader = new StreamReader(serverPasswordsFile))
                    {
                        this.ServerPasswords = JsonConvert.DeserializeObject<List<ServerPasswords>>(streamReader.ReadToEnd());
                    }
                }
                catch
                {
                    MessageBox.Show("There was a problem reading the saved server passwords file!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// Same as getServerPasswords for the country cache; loaded entries let queryAServer skip
        /// the lookups for known addresses.
        /// </summary>
        private void getServerCountries(string file)
        {
            if (!this.fileEmpty(file))
            {
                try
                {
                    using (StreamReader streamReader = new StreamReader(file))
                    {
                        this.ServerCountries = JsonConvert.DeserializeObject<List<ServerCountry>>(streamReader.ReadToEnd());
                    }
                }
                catch
                {
                    MessageBox.Show("There was a problem reading the saved server countries file!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// Writes only when there is at least one password, so an emptied list leaves the existing
        /// file as it was.
        /// </summary>
        private void saveServerPasswords(string serverPasswordsFile)
        {
            if (this.ServerPasswords != null && this.ServerPasswords.Count > 0)
            {
                try
                {
                    File.WriteAllText(serverPasswordsFile, JsonConvert.SerializeObject(this.ServerPasswords));
                }
                catch
                {
                    MessageBox.Show("There was a problem saving the entered server passwords into the file!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// Same rule for the country cache: nothing is written when the list is empty.
        /// </summary>
        private void saveServerCountries(string file)
        {
            if (this.ServerCountries != null && this.ServerCountries.Any<ServerCountry>())
            {
                try
                {
                    File.WriteAllText(file, JsonConvert.SerializeObject(this.ServerCountries));
                }
                catch
                {
                    MessageBox.Show("There was a problem saving the server countries into the file!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// True for a missing file as well as a zero-length one; callers use it to skip reading or
        /// to download first.
        /// </summary>
        private bool fileEmpty(string file)
        {
            if (File.Exists(file) && new FileInfo(file).Length == 0L)
            {
                return true;
            }
            if (!File.Exists(file))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Rebuilds the game combo box as All plus each game whose executable exists in its folder,
        /// ticking that game's checkbox and enabling its launch button, then tries to select
        /// gameToQueryOnly.
        /// </summary>
        private void checkBoxesGamesInstalled()
        {
            this.AddItemToComboBox("clear");
            this.AddItemToComboBox(ALL);
            if (File.Exists(this.MOHAAPath + "\\" + AABinary))
            {
                this.ManipulateCheckbox(AA);
                this.EnableButton(AA);
                this.AddItemToComboBox(AA);
            }
            if (File.Exists(this.MOHAAPath + "\\" + SHBinary))
            {
                this.ManipulateCheckbox(SH);
                this.EnableButton(SH);
                this.AddItemToComboBox(SH);
            }
            if (File.Exists(this.MOHAAPath + "\\" + BTBinary))
            {
                this.ManipulateCheckbox(BT);
                this.EnableButton(BT);
                this.AddItemToComboBox(BT);
            }
            if (File.Exists(this.MOHPAPath + "\\" + PABinary))
            {
                this.ManipulateCheckbox(PA);
                this.EnableButton(PA);
                this.AddItemToComboBox(PA);
            }
            this.ManipulateDDListIndex("gameBox", this.gameToQueryOnly);
        }

        /// <summary>
        /// Called on the UI thread by refreshServers before the refresh worker starts. oldCount
        /// keeps the previous size for the next throttle decision and is left unchanged when the
        /// old list was empty. MOHAAServers and MOHAAManualIPs get new instances, then counters,
        /// labels, progress and grid are reset.
        /// </summary>
        public void resetVarsBeforeServerQuery()
        {
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0)
            {
                this.oldCount = this.MOHAAServers.Count;
            }
            this.promptedForGame = 0;
            this.MOHAAServers = new List<MOHAAServer>(2000);
            this.MOHAAManualIPs = new List<string>();
            this.totalServers = 0;
            this.serversQueried = 0;
            this.totalPlayers = 0;
            this.totalManualCount = 0;
            this.serversOnline = 0;
            this.logBox.Text = "";
            this.SetTotalServersToQueryText("Querying " + this.totalServers.ToString() + " Server(s)");
            this.SetQueriedServersText("Queried " + this.serversQueried.ToString() + " Server(s)");
            this.SetTotalOnlineServersText("Servers Online and Shown By Options: " + this.serversOnline.ToString());
            this.SetTotalPlayersOnline("Total Players Online: " + this.totalPlayers.ToString());
            this.ManipulateProgressBarPercentage(0);
            this.ClearAllGridData();
        }

        /// <summary>
        /// Entry point for every full refresh. It refuses while a chunk worker is busy; otherwise
        /// it applies a 4-minute throttle when the previous refresh found over 100 servers outside
        /// debug mode, or 10 seconds otherwise. Example: 150 servers last time and 3 minutes
        /// elapsed gives 3 &lt; 4, so the wait message shows and the buttons are re-enabled. On
        /// success it stamps both timestamps, resets state and starts the refresh worker.
        /// </summary>
        public void refreshServers()
        {
            if (this.NoBackgroundWorkersBusy())
            {
                this.refreshButton.Enabled = false;
                this.refreshServerListToolStripMenuItem.Enabled = false;
                int elapsed = 0;
                int waitTime = 0;
                string units = "";
                if (this.oldCount > 100 && this.devDebugMode != 1)
                {
                    elapsed = this.getDateDifferenceInMinutes();
                    waitTime = 4;
                    units = "minutes";
                }
                else
                {
                    elapsed = this.getDateDifferenceInSeconds();
                    waitTime = 10;
                    units = "seconds";
                }
                if (elapsed >= waitTime)
                {
                    this.lastScanMinutes = DateTime.Now;
                    this.lastScan = DateTime.Now;
                    this.resetVarsBeforeServerQuery();
                    this.rebuildMOHAAServerList();
                    return;
                }
                this.refreshButton.Enabled = true;
                this.refreshServerListToolStripMenuItem.Enabled = true;
                this.plsWait(waitTime, units);
                return;
            }
            else
            {
                MessageBox.Show("Unable to refresh the server list because the game server list is still being constructed from the last refresh!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Checks only the sixteen chunk-worker fields.
        /// </summary>
        private bool NoBackgroundWorkersBusy()
        {
            if (this.firstIteration.IsBusy || this.secondIteration.IsBusy || this.thirdIteration.IsBusy || this.fourthIteration.IsBusy || this.fifthIteration.IsBusy || this.sixthIteration.IsBusy || this.seventhIteration.IsBusy || this.eighthIteration.IsBusy || this.Itr9.IsBusy || this.Itr10.IsBusy || this.Itr11.IsBusy || this.Itr12.IsBusy || this.Itr13.IsBusy || this.Itr14.IsBusy || this.Itr15.IsBusy || this.Itr16.IsBusy)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Deletes the favorites file when the last favorite is removed, since FormClosing writes
        /// it only for a non-empty list.
        /// </summary>
        private void removeFavorite(string address)
        {
            if (this.MOHAAFavoriteIPs.Contains(address))
            {
                this.MOHAAFavoriteIPs.Remove(address);
                if (this.MOHAAFavoriteIPs.Count == 0)
                {
                    File.Delete(this.favoriteServerListFile);
                }
            }
        }

        /// <summary>
        /// Parses the grid's players text: 3/16 splits into two parts and 3 &gt; 0 gives true;
        /// 0/16, an empty string or text without exactly one slash gives false. A non-numeric first
        /// part throws from Convert.ToInt32.
        /// </summary>
        private bool hasPlayersInServer(string playerCount)
        {
            if (playerCount != string.Empty)
            {
                string[] array = playerCount.Split(new char[]
				{
					'/'
				});
                if (array.Length == 2)
                {
                    int num = Convert.ToInt32(array[0]);
                    if (num > 0)
                    {
                        return true;
                    }
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Accepts only ip:port with exactly one colon and an address passing genericIPValidator;
        /// duplicates are ignored.
        /// </summary>
        private void AddFavorite(string address)
        {
            if (address.IndexOf(':') != -1)
            {
                string[] array = address.Split(new char[]
				{
					':'
				});
                if (array.Length == 2 && !this.MOHAAFavoriteIPs.Contains(address) && ValidationHelper.genericIPValidator(array[0]))
                {
                    this.MOHAAFavoriteIPs.Add(address);
                }
            }
        }

        /// <summary>
        /// Adds a trimmed ip:port line when it has exactly one colon, a valid IP and is not already
        /// listed. Favorites go to index 0, and a favorite already present is moved there: [a:1,
        /// b:2] plus favorite b:2 becomes [b:2, a:1]. Duplicates of non-favorites are dropped, so
        /// the first source to list an address keeps its position.
        /// </summary>
        private void addManualServerToList(string line, bool isFavorite = false)
        {
            if (line.IndexOf(":") != -1)
            {
                string[] array = line.Split(new char[]
				{
					':'
				});
                if (array.Length == 2)
                {
                    string ip = array[0];
                    if (!this.MOHAAManualIPs.Contains(line.Trim()) && ValidationHelper.genericIPValidator(ip))
                    {
                        if (isFavorite)
                        {
                            this.MOHAAManualIPs.Insert(0, line.Trim());
                        }
                        else
                        {
                            this.MOHAAManualIPs.Add(line.Trim());
                        }
                    }
                    else
                    {
                        if (isFavorite)
                        {
                            int num = this.MOHAAManualIPs.IndexOf(line.Trim());
                            if (num != -1)
                            {
                                this.MOHAAManualIPs.RemoveAt(num);
                                this.MOHAAManualIPs.Insert(0, line.Trim());
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds a server record from one status query. The address must contain a colon, since
        /// array[1] is read unconditionally and converted with Convert.ToInt32. A non-empty
        /// ServerName marks it Online, fills the other fields, pings it four times and resolves its
        /// country from the cache or, failing that, two lookups; otherwise it returns Offline with
        /// an empty Version and no name.
        /// </summary>
        public MOHAAServer queryAServer(string address)
        {
            this.writeToLogfile("Beginning to build MOHAAServer Object using IP \"" + address + "\"...", 0);
            string[] array = address.Split(new char[]
			{
				':'
			});
            MOHAAServer MOHAAServer = new MOHAAServer();
            MOHAAServer.ServerIPAndPort = array[0] + ":" + array[1];
            MOHAAServer.ServerIP = array[0];
            MOHAAServer.ServerPort = Convert.ToInt32(array[1]);
            Dictionary<string, string> dictionary = this.queryEachServer(MOHAAServer.ServerIP, MOHAAServer.ServerPort);
            if (dictionary.ContainsKey("ServerName") && dictionary["ServerName"] != null && dictionary["ServerName"] != string.Empty)
            {
                MOHAAServer.Status = "Online";
                if (dictionary.ContainsKey("MaxPlayers") && dictionary["MaxPlayers"] != null && dictionary["MaxPlayers"] != string.Empty)
                {
                    MOHAAServer.MaxPlayers = Convert.ToInt32(dictionary["MaxPlayers"]);
                }
                else
                {
                    MOHAAServer.MaxPlayers = 0;
                }
                if (dictionary.ContainsKey("ServerName") && dictionary["ServerName"] != null && dictionary["ServerName"] != string.Empty)
                {
                    MOHAAServer.ServerName = dictionary["ServerName"];
                }
                if (dictionary.ContainsKey("MapName") && dictionary["MapName"] != null && dictionary["MapName"] != string.Empty)
                {
                    MOHAAServer.MapName = dictionary["MapName"];
                }
                if (dictionary.ContainsKey("GameType") && dictionary["GameType"] != null && dictionary["GameType"] != string.Empty)
                {
                    MOHAAServer.GameType = dictionary["GameType"];
                }
                if (dictionary.ContainsKey("Players") && dictionary["Players"] != null && dictionary["Players"] != string.Empty)
                {
                    // The dictionary holds the raw player lines joined with splitString;
                    // NumPlayers is the count parsed from them, not a value the server reports.
                    MOHAAServer.Players = this.parsePlayers(dictionary["Players"]);
                    MOHAAServer.NumPlayers = MOHAAServer.Players.Count;
                }
                else
                {
                    MOHAAServer.NumPlayers = 0;
                }
                if (dictionary.ContainsKey("Version") && dictionary["Version"] != null && dictionary["Version"] != string.Empty)
                {
                    MOHAAServer.Version = dictionary["Version"];
                }
                else
                {
                    MOHAAServer.Version = string.Empty;
                }
                // Blocking: four echoes, each waiting up to 1000 ms, and 999 comes back when none
                // succeeds.
                MOHAAServer.Ping = Convert.ToInt32(PingTimeAverage(MOHAAServer.ServerIP, 4));
                ServerCountry query;
                // Reads the shared cache under the lock because other query workers may be adding
                // to it.
                lock (_syncObject)
                {
                    query = (from c in this.ServerCountries 
                                 where c.IPandPort == MOHAAServer.ServerIPAndPort 
                                 select c).FirstOrDefault();
                }
                // A cached unknown is treated as a miss and looked up again.
                if (query != null && !string.IsNullOrEmpty(query.Country) && query.Country != "unknown")
                {
                    MOHAAServer.ServerCountry = query.Country;
                }
                else
                {
                    MOHAAServer.ServerCountry = GeoIPHelper.GetCountryByGeoLookup(MOHAAServer.ServerIP);
                    // The second lookup runs only when the first returns unknown; unknown results
                    // are not cached, so they are retried on the next refresh.
                    if (MOHAAServer.ServerCountry == "unknown")
                    {
                        MOHAAServer.ServerCountry = GeoIPHelper.GetCountryByIPWIPMania(MOHAAServer.ServerIP);
                    }
                    if (MOHAAServer.ServerCountry != "unknown")
                    {
                        lock (_syncObject)
                        {
                            this.ServerCountries.Add(new ServerCountry
                            {
                                Country = MOHAAServer.ServerCountry,
                                IPandPort = MOHAAServer.ServerIPAndPort 
                            });
                        }
                    }
                }
                return MOHAAServer;
            }
            MOHAAServer.Status = "Offline";
            MOHAAServer.Version = string.Empty;
            return MOHAAServer;
        }

        /// <summary>
        /// Splits on splitString, then splits each entry at its first whitespace into two fields:
        /// the first becomes PlayerPing and the rest, with double quotes removed, the name.
        /// Example: 50 "Bob" gives ping 50 and name Bob. Empty entries and entries without
        /// whitespace are skipped; a non-numeric first field throws.
        /// </summary>
        public List<MOHAAPlayer> parsePlayers(string players)
        {
            List<MOHAAPlayer> list = new List<MOHAAPlayer>();
            string[] entries = players.Split(new string[] { splitString }, StringSplitOptions.None);
            for (int i = 0; i < entries.Length; i++)
            {
                string entry = entries[i];
                if (entry != string.Empty)
                {
                    Regex regex = new Regex("\\s");
                    string[] fields = regex.Split(entry, 2);
                    if (fields.Length == 2)
                    {
                        MOHAAPlayer player = new MOHAAPlayer();
                        player.PlayerPing = Convert.ToInt32(fields[0]);
                        player.PlayerName = fields[1].Replace("\"", "");
                        list.Add(player);
                    }
                }
            }
            return list;
        }

        public Dictionary<string, string> queryEachServer(string ServerIP, int ServerPort)
        {
            Dictionary<string, string> dictionary = new Dictionary<string, string>();
            string response = string.Empty;
            this.writeToLogfile(string.Concat(new object[]
			{
				"Attempting to query Medal of Honor Server \"",
				ServerIP,
				":",
				ServerPort,
				"\"..."
			}), 0);
            response = QueryHelper.QueryServerGetStatus(ServerIP, ServerPort, "getstatus", true, this.queryTimeout, false);
            // Replies that begin with the prefix from GenericHelper.getStartOfExceptionMessage are
            // logged as failures instead of parsed.
            if (response != string.Empty && !response.StartsWith(GenericHelper.getStartOfExceptionMessage()))
            {
                string[] lines = response.Split(new string[]
				{
					"\r\n",
					"\n"
				}, StringSplitOptions.None);
                if (lines.Length > 1)
                {
                    // Keys and values alternate in the split, so a value sits at its key's index
                    // plus one; a missing key gives IndexOf -1, which reads element 0.
                    List<string> info = lines[1].Split(new char[]
					{
						'\\'
					}).ToList<string>();
                    string maxClients = info[info.IndexOf("sv_maxclients") + 1];
                    string versionText = info[info.IndexOf("version") + 1];
                    string version = this.parseGameVersion(versionText);
                    string gameType = info[info.IndexOf("g_gametypestring") + 1];
                    dictionary["GameType"] = gameType;
                    dictionary["Version"] = version;
                    // sv_maxclients may carry extra text after a space; only the part before it is
                    // kept and non-digits are then stripped, so 32 x becomes 32.
                    int spaceIndex = maxClients.IndexOf(' ');
                    if (spaceIndex != -1)
                    {
                        dictionary["MaxPlayers"] = maxClients.Substring(0, spaceIndex);
                    }
                    else
                    {
                        dictionary["MaxPlayers"] = maxClients;
                    }
                    dictionary["MaxPlayers"] = Regex.Replace(dictionary["MaxPlayers"], "[^0-9]", "");
                    dictionary["ServerName"] = info[info.IndexOf("sv_hostname") + 1];
                    dictionary["MapName"] = info[info.IndexOf("mapname") + 1];
                }
                // Player lines are joined with splitString into one value so they fit the string
                // dictionary; parsePlayers splits them back apart.
                for (int i = 2; i < lines.Length; i++)
                {
                    if (lines[i] != string.Empty)
                    {
                        if (dictionary.ContainsKey("Players"))
                        {
                            dictionary["Players"] = dictionary["Players"] + ServerList.splitString + lines[i];
                        }
                        else
                        {
                            dictionary["Players"] = lines[i];
                        }
                    }
                }
            }
            else
            {
                this.writeToLogfile(string.Concat(new object[]
				{
					"Failed to query server \"",
					ServerIP,
					":",
					ServerPort,
					"\"! ",
					response
				}), 0);
            }
            return dictionary;
        }

        /// <summary>
        /// Converts hex text two characters at a time: 0aff gives {0x0A, 0xFF}. An odd length makes
        /// the last Substring throw.
        /// </summary>
        public static byte[] StringToByteArray(string hex)
        {
            return (
                from x in Enumerable.Range(0, hex.Length)
                where x % 2 == 0
                select x).Select(delegate (int x)
                {
                    return Convert.ToByte(hex.Substring(x, 2), 16);
                }).ToArray<byte>();
        }

        /// <summary>
        /// Maps version text to a tag by substring, testing SH's marker first, then BT, AA and PA;
        /// the first match wins, and text with none of them gives an empty string, which shows the
        /// question-mark icon and launches with the AA executable.
        /// </summary>
        private string parseGameVersion(string version)
        {
            string result = "";
            if (version.IndexOf("Spearhead") != -1)
            {
                result = SH;
            }
            else
            {
                if (version.IndexOf("Breakthrough") != -1)
                {
                    result = BT;
                }
                else
                {
                    if (version.IndexOf("Allied Assault") != -1)
                    {
                        result = AA;
                    }
                    else
                    {
                        if (version.IndexOf("Pacific Assault") != -1)
                        {
                            result = PA;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Sends echoNum pings with a 1000 ms timeout each and averages only successful replies
        /// with a non-zero round trip; failures and zero times shrink the divisor. The division is
        /// integer: 40, 41 and 43 ms with one failure out of four give 124/3 = 41. No usable reply
        /// returns 999.
        /// </summary>
        public static double PingTimeAverage(string host, int echoNum)
        {
            long totalTime = 0L;
            int timeout = 1000;
            Ping ping = new Ping();
            int replies = echoNum;
            for (int i = 0; i < echoNum; i++)
            {
                PingReply pingReply = ping.Send(host, timeout);
                if (pingReply.Status == IPStatus.Success)
                {
                    long roundtripTime = pingReply.RoundtripTime;
                    if (roundtripTime != 0L)
                    {
                        totalTime += roundtripTime;
                    }
                    else
                    {
                        replies--;
                    }
                }
                else
                {
                    replies--;
                }
            }
            ping.Dispose();
            if (replies == 0)
            {
                return 999.0;
            }
            return totalTime / replies;
        }

        /// <summary>
        /// Adds one row with cells in the grid's column order; row -1 appends and any other index
        /// inserts at that position. Online servers with no players appear only with
        /// showEmptyServers 1, and servers without a name appear only with showOfflineServers 1,
        /// with the offline status icon; otherwise nothing is added.
        /// </summary>
        private void addRecordToGrid(MOHAAServer MOHServer, int row = -1)
        {
            Image starImage = this.getStarImage(MOHServer);
            Image flagImage = this.getFlagImage(MOHServer);
            Image gameImage = this.getGameImage(MOHServer);
            Image image = Resources.online;
            Image image2 = Resources.offline;
            if (row != -1)
            {
                if (MOHServer.ServerName != null && MOHServer.ServerName != string.Empty)
                {
                    if (MOHServer.NumPlayers == 0)
                    {
                        if (this.showEmptyServers == 1)
                        {
                            this.DataGrid.Rows.Insert(row, new object[]
							{
								starImage,
								flagImage,
								image,
								gameImage,
								MOHServer.ServerName,
								string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
								MOHServer.GameType,
								MOHServer.MapName,
								MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
								MOHServer.Ping,
								"Refresh",
								"Join",
								"Join w/ Pass"
							});
                        }
                        return;
                    }
                    this.DataGrid.Rows.Insert(row, new object[]
					{
						starImage,
						flagImage,
						image,
						gameImage,
						MOHServer.ServerName,
						string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
						MOHServer.GameType,
						MOHServer.MapName,
						MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
						MOHServer.Ping,
						"Refresh",
						"Join",
						"Join w/ Pass"
					});
                    return;
                }
                else
                {
                    if (this.showOfflineServers == 1)
                    {
                        this.DataGrid.Rows.Insert(row, new object[]
						{
							starImage,
							flagImage,
							image2,
							gameImage,
							MOHServer.ServerName,
							string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
							MOHServer.GameType,
							MOHServer.MapName,
							MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
							MOHServer.Ping,
							"Refresh",
							"Join",
							"Join w/ Pass"
						});
                        return;
                    }
                }
            }
            else
            {
                if (MOHServer.ServerName != null && MOHServer.ServerName != string.Empty)
                {
                    if (MOHServer.NumPlayers == 0)
                    {
                        if (this.showEmptyServers == 1)
                        {
                            this.DataGrid.Rows.Add(new object[]
							{
								starImage,
								flagImage,
								image,
								gameImage,
								MOHServer.ServerName,
								string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
								MOHServer.GameType,
								MOHServer.MapName,
								MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
								MOHServer.Ping,
								"Refresh",
								"Join",
								"Join w/ Pass"
							});
                        }
                        return;
                    }
                    this.DataGrid.Rows.Add(new object[]
					{
						starImage,
						flagImage,
						image,
						gameImage,
						MOHServer.ServerName,
						string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
						MOHServer.GameType,
						MOHServer.MapName,
						MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
						MOHServer.Ping,
						"Refresh",
						"Join",
						"Join w/ Pass"
					});
                    return;
                }
                else
                {
                    if (this.showOfflineServers == 1)
                    {
                        this.DataGrid.Rows.Add(new object[]
						{
							starImage,
							flagImage,
							image2,
							gameImage,
							MOHServer.ServerName,
							string.Concat(MOHServer.ServerIP, ":", MOHServer.ServerPort),
							MOHServer.GameType,
							MOHServer.MapName,
							MOHServer.NumPlayers.ToString() + "/" + MOHServer.MaxPlayers.ToString(),
							MOHServer.Ping,
							"Refresh",
							"Join",
							"Join w/ Pass"
						});
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Icon by Version; an empty or null Version gives the question-mark icon, and a non-empty
        /// unknown tag keeps the AA icon.
        /// </summary>
        private Image getGameImage(MOHAAServer MOHServer)
        {
            Image image = Resources.moh20;
            if (MOHServer.Version != null && MOHServer.Version != string.Empty)
            {
                if (MOHServer.Version == AA)
                {
                    image = Resources.moh20;
                }
                else if (MOHServer.Version == SH)
                {
                    image = Resources.mohsp20;
                }
                else if (MOHServer.Version == BT)
                {
                    image = Resources.mohbr20;
                }
                else if (MOHServer.Version == PA)
                {
                    image = Resources.mohpa20;
                }
            }
            else
            {
                image = Resources.qmark;
            }
            return image;
        }

        /// <summary>
        /// Logs a banner and starts refreshServ_DoWork on a new worker, so the network steps of a
        /// full refresh run off the UI thread.
        /// </summary>
        private void rebuildMOHAAServerList()
        {
            DateTime date = DateTime.Now;
            this.writeToLogfile("***********************************************************", 1);
            this.writeToLogfile("Generating Medal of Honor Servers List On: " + date.ToString(), 1);
            this.writeToLogfile("***********************************************************", 1);
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.DoWork += new DoWorkEventHandler(this.refreshServ_DoWork);
            backgroundWorker.RunWorkerAsync();
        }

        /// <summary>
        /// With 8 or more addresses the list is cut into eight chunks of ceil(total/8), each with
        /// its own worker; 50 addresses give chunks of 7 starting at 0, 7, ..., 49. The first chunk
        /// starts alone and the rest follow after a 2-second pause. Fewer than 8 addresses are
        /// started directly from this thread.
        /// </summary>
        private void queryManualServers()
        {
            this.writeToLogfile("Querying " + this.MOHAAManualIPs.Count + " total servers...", 1);
            this.totalServers = this.MOHAAManualIPs.Count;
            this.totalManualCount = this.MOHAAManualIPs.Count;
            if (this.totalManualCount >= 8)
            {
                this.numThreads = (int)Math.Ceiling(this.totalServers / 8.0);
                this.firstIteration = new BackgroundWorker();
                this.firstIteration.DoWork += new DoWorkEventHandler(this.firstIteration_DoWork);
                this.firstIteration.RunWorkerAsync();
                Thread.Sleep(2000);
                this.secondIteration = new BackgroundWorker();
                this.secondIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.secondIteration.RunWorkerAsync(1);
                this.thirdIteration = new BackgroundWorker();
                this.thirdIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.thirdIteration.RunWorkerAsync(2);
                this.fourthIteration = new BackgroundWorker();
                this.fourthIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.fourthIteration.RunWorkerAsync(3);
                this.fifthIteration = new BackgroundWorker();
                this.fifthIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.fifthIteration.RunWorkerAsync(4);
                this.sixthIteration = new BackgroundWorker();
                this.sixthIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.sixthIteration.RunWorkerAsync(5);
                this.seventhIteration = new BackgroundWorker();
                this.seventhIteration.DoWork += new DoWorkEventHandler(this.genItr_DoWork);
                this.seventhIteration.RunWorkerAsync(6);
                this.eighthIteration = new BackgroundWorker();
                this.eighthIteration.DoWork += new DoWorkEventHandler(this.lastIteration_DoWork);
                this.eighthIteration.RunWorkerAsync(7);
                return;
            }
            this.queryManualServersInIterations(0, this.totalManualCount);
        }

        /// <summary>
        /// length is used as an exclusive end index. Each address with a colon in [start, length)
        /// gets its own BackgroundWorker running queryServer_DoWork, so a chunk starts as many
        /// concurrent queries as it has addresses; ElementAtOrDefault skips indexes past the end.
        /// </summary>
        public void queryManualServersInIterations(int start, int length)
        {
            for (int i = start; i < length; i++)
            {
                if (this.MOHAAManualIPs.ElementAtOrDefault(i) != null && this.MOHAAManualIPs[i].IndexOf(":") != -1)
                {
                    BackgroundWorker backgroundWorker = new BackgroundWorker();
                    backgroundWorker.DoWork += new DoWorkEventHandler(this.queryServer_DoWork);
                    backgroundWorker.RunWorkerAsync(this.MOHAAManualIPs[i]);
                }
            }
        }

        /// <summary>
        /// Clears the grid and re-adds each server through addRecordToGrid, so the show-empty and
        /// show-offline options apply again on every rebuild; the loop runs over a ToList copy of
        /// the given list.
        /// </summary>
        private void buildUIList(List<MOHAAServer> MOHAAServersList)
        {
            this.ClearAllGridData();
            if (MOHAAServersList != null && MOHAAServersList.Count > 0)
            {
                List<MOHAAServer> list = MOHAAServersList.ToList<MOHAAServer>();
                foreach (MOHAAServer current in list)
                {
                    this.addRecordToGrid(current, -1);
                }
            }
        }

        /// <summary>
        /// Rebuilds ip:port from the record and returns the gold star for favorites; a record
        /// without an IP compares the empty string and gets the grey star.
        /// </summary>
        private Image getStarImage(MOHAAServer MOHServer)
        {
            string text = "";
            if (MOHServer.ServerIP != null && MOHServer.ServerIP != string.Empty)
            {
                text = MOHServer.ServerIP + ":" + MOHServer.ServerPort;
            }
            Image result;
            if (this.MOHAAFavoriteIPs.Contains(text))
            {
                result = Resources.star_small;
            }
            else
            {
                result = Resources.star_small_grey;
            }
            return result;
        }

        /// <summary>
        /// Rebuilds the grid from MOHAAServers, keeping only servers whose lower-cased Version
        /// equals gameFilter unless the filter is empty or all in any case. gameFilter itself is
        /// compared as given, so it must already be lower-case like the tags.
        /// </summary>
        private void resetListWithDefault(string gameFilter = "")
        {
            if (this.MOHAAServers != null && this.MOHAAServers.Count > 0)
            {
                if (gameFilter != string.Empty && gameFilter.ToLower() != ALL)
                {
                    List<MOHAAServer> list = (
                        from c in this.MOHAAServers
                        where c.Version.ToLower() == gameFilter
                        select c).ToList<MOHAAServer>();
                    this.buildUIList(list);
                    return;
                }
                this.buildUIList(this.MOHAAServers);
            }
        }

        /// <summary>
        /// Blocks the calling refresh worker for up to 15 one-second polls while the socket is
        /// missing or not yet Closed; websocket_Opened closes it after sending its requests, which
        /// normally ends the wait early. The socket reference is dropped afterwards.
        /// </summary>
        public void getServers()
        {
            this.writeToLogfile("Attempting to retrieve servers from the reborn master websocket service.  This may take 15 seconds before proceeding...", 1);
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerSupportsCancellation = true;
            backgroundWorker.DoWork += new DoWorkEventHandler(this.queryWebSocketServer_DoWork);
            backgroundWorker.RunWorkerAsync();
            for (int i = 0; (this.websocket == null || this.websocket.State != WebSocketState.Closed) && i < 15; i++)
            {
                Thread.Sleep(1000);
            }
            this.writeToLogfile("Timing websocket server out after 15 seconds if still open...", 1);
            backgroundWorker.CancelAsync();
            this.websocket = null;
        }

        /// <summary>
        /// Sends one getservers request per game allowed by gameToQueryOnly (every game for ALL or
        /// empty), then closes the socket, which is the state getServers waits for.
        /// </summary>
        public void websocket_Opened(object sender, EventArgs e)
        {
            this.writeToLogfile("WebSocket connection successfully established to " + this.servicePath + "...", 1);
            this.writeToLogfile("Opening socket connection to Reborn Master Server...", 0);
            if (this.gameToQueryOnly == AA || this.gameToQueryOnly == ALL || this.gameToQueryOnly == string.Empty)
            {
                this.websocket.Send("getservers mohaa");
            }
            if (this.gameToQueryOnly == SH || this.gameToQueryOnly == ALL || this.gameToQueryOnly == string.Empty)
            {
                this.websocket.Send("getservers mohaas");
            }
            if (this.gameToQueryOnly == BT || this.gameToQueryOnly == ALL || this.gameToQueryOnly == string.Empty)
            {
                this.websocket.Send("getservers mohaab");
            }
            if (this.gameToQueryOnly == PA || this.gameToQueryOnly == ALL || this.gameToQueryOnly == string.Empty)
            {
                this.websocket.Send("getservers mohpa");
            }
            this.websocket.Close();
        }

        /// <summary>
        /// Each message is treated as a JSON server list; a parse failure is logged to the file and
        /// to the on-screen log.
        /// </summary>
        public void websocketClient_MessageReceived(object sender, MessageReceivedEventArgs e)
        {
            try
            {
                this.getSocketServers(e.Message);
            }
            catch (Exception ex)
            {
                this.writeToLogfile(string.Concat(new object[]
				{
					"Error querying Reborn Master Server: \"",
					ex.Message,
					"\" with an inner exception message of \"",
					ex.InnerException,
					"\""
				}), 0);
                this.writeToLogfile(string.Concat(new object[]
				{
					"Error querying Reborn Master Server: \"",
					ex.Message,
					"\" with an inner exception message of \"",
					ex.InnerException,
					"\""
				}), 1);
            }
        }

        /// <summary>
        /// Deserialises a list of JSONServer entries and feeds each as ip:port through
        /// addManualServerToList, so master-service addresses get the same validation and
        /// de-duplication as the file lists.
        /// </summary>
        public void getSocketServers(string message)
        {
            List<JSONServer> list = JsonConvert.DeserializeObject<List<JSONServer>>(message);
            this.writeToLogfile(string.Concat(new string[]
			{
				"Retrieved ",
				list.Count.ToString(),
				" IP Addresses from Socket Path ",
				this.servicePath,
				"."
			}), 0);
            this.writeToLogfile(string.Concat(new string[]
			{
				"Retrieved ",
				list.Count.ToString(),
				" IP Addresses from Socket Path ",
				this.servicePath,
				"."
			}), 1);
            foreach (JSONServer current in list)
            {
                this.addManualServerToList(current.Ip + ":" + current.Port.ToString(), false);
            }
        }

        /// <summary>
        /// Errors are only logged to the file and the console; the refresh carries on with the
        /// addresses already collected once getServers' wait ends.
        /// </summary>
        public void websocketClient_Error(object sender, SuperSocket.ClientEngine.ErrorEventArgs e)
        {
            this.writeToLogfile("WebSocket encountered an error: " + e.Exception.Message + "." + Environment.NewLine + e.Exception.StackTrace, 0);
            Console.WriteLine(string.Concat(new object[]
			{
				e.Exception.GetType(),
				": ",
				e.Exception.Message,
				Environment.NewLine,
				e.Exception.StackTrace
			}));
            if (e.Exception.InnerException != null)
            {
                Console.WriteLine(e.Exception.InnerException.GetType());
            }
        }

        /// <summary>
        /// With useLogFile 1, appends under the shared lock so concurrent workers do not interleave
        /// writes, with a session banner before the first line. showInLogBox 1 also appends the
        /// text to the on-screen log whatever useLogFile is.
        /// </summary>
        public void writeToLogfile(string toWrite, int showInLogBox = 0)
        {
            if (this.useLogFile == 1)
            {
                lock (_syncObject)
                {
                    using (StreamWriter streamWriter = File.AppendText(this.logFile))
                    {
                        if (this.logCount == 0)
                        {
                            string text = DateTime.Now.ToString("MM-dd-yyyy HH:mm:s tt");
                            streamWriter.WriteLine("\n***************************************************************************\nSession Started at " + text + "\n***************************************************************************");
                        }
                        streamWriter.WriteLine(toWrite);
                        this.logCount++;
                    }
                }
            }
            if (showInLogBox == 1)
            {
                this.ManipulateLogBoxText(toWrite + "\n");
            }
        }

        /// <summary>
        /// Known country codes map to bundled flags; any other code asks GeoIPHelper for an image
        /// and falls back to unknown if that throws. Reading RawFormat then checks the image: a
        /// null image throws NullReferenceException and also yields unknown.
        /// </summary>
        private Image getFlagImage(MOHAAServer MOHServer)
        {
            Image image = Resources.unknown;
            if (!string.IsNullOrEmpty(MOHServer.ServerCountry))
            {
                switch (MOHServer.ServerCountry)
                {
                case "US":
                    image = Resources.us;
                    break;
                case "CA":
                    image = Resources.ca;
                    break;
                case "RU":
                    image = Resources.ru;
                    break;
                case "FR":
                    image = Resources.fra;
                    break;
                case "AU":
                    image = Resources.au;
                    break;
                case "CL":
                    image = Resources.cl;
                    break;
                case "CN":
                    image = Resources.cn;
                    break;
                case "NL":
                    image = Resources.nl;
                    break;
                case "GB":
                    image = Resources.uk;
                    break;
                case "MX":
                    image = Resources.mx;
                    break;
                case "AR":
                    image = Resources.ar;
                    break;
                case "BR":
                    image = Resources.br;
                    break;
                case "PL":
                    image = Resources.pl;
                    break;
                case "EU":
                    image = Resources.eu;
                    break;
                case "DE":
                    image = Resources.de;
                    break;
                case "NZ":
                    image = Resources.nz;
                    break;
                case "HU":
                    image = Resources.hu;
                    break;
                case "SK":
                    image = Resources.sk;
                    break;
                case "JP":
                    image = Resources.jp;
                    break;
                case "XX":
                    image = Resources.xx;
                    break;
                case "SE":
                    image = Resources.se;
                    break;
                case "ES":
                    image = Resources.es;
                    break;
                case "PT":
                    image = Resources.pt;
                    break;
                case "KR":
                    image = Resources.kr;
                    break;
                case "ZA":
                    image = Resources.za;
                    break;
                case "EG":
                    image = Resources.eg;
                    break;
                case "IN":
                    image = Resources._in;
                    break;
                case "TR":
                    image = Resources.tr;
                    break;
                default:
                    try
                    {
                        image = GeoIPHelper.GetCountryFlagImage(MOHServer.ServerCountry);
                    }
                    catch
                    {
                        return Resources.unknown;
                    }
                    break;
                }
            }
            try
            {
                System.Drawing.Imaging.ImageFormat rawFormat = image.RawFormat;
            }
            catch
            {
                return Resources.unknown;
            }
            return image;
        }

        /// <summary>
        /// Reads basepath from a per-user registry key. Registry.GetValue returns null when the key
        /// is missing, so ToString throws and the catch leaves MOHAAPath as it was; a missing value
        /// under an existing key gives the empty default.
        /// </summary>
        public void detectMOHAAPath()
        {
            try
            {
                string name = "HKEY_CURRENT_USER\\Software\\2015\\MOHAA";
                this.MOHAAPath = Registry.GetValue(name, "basepath", "").ToString();
                this.MOHAAPath = GenericHelper.stripInvalidCharsFromRegistryStr(this.MOHAAPath);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Same pattern for MOHPAPath under its own registry key.
        /// </summary>
        public void detectMOHPAPath()
        {
            try
            {
                string name = "HKEY_CURRENT_USER\\Software\\EA Games\\Medal of Honor Pacific Assault\\1.0";
                this.MOHPAPath = Registry.GetValue(name, "basepath", "").ToString();
                this.MOHPAPath = GenericHelper.stripInvalidCharsFromRegistryStr(this.MOHPAPath);
            }
            catch
            {
            }
        }

        public void plsWait(int timeToWait = 10, string units = "seconds")
        {
            MessageBox.Show(string.Concat(new object[]
			{
				"You must wait at least ",
				timeToWait,
				" ",
				units,
				" before refreshing a server to keep your impact on performance at a minimal."
			}), "Info", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Whole seconds since lastScan, truncated: 9.9 seconds gives 9, which still fails the
        /// 10-second throttle.
        /// </summary>
        public int getDateDifferenceInSeconds()
        {
            DateTime now = DateTime.Now;
            this.diff = now - this.lastScan;
            return (int)this.diff.TotalSeconds;
        }

        /// <summary>
        /// Whole minutes since lastScanMinutes, truncated: 3 minutes 59 seconds gives 3.
        /// </summary>
        public int getDateDifferenceInMinutes()
        {
            DateTime now = DateTime.Now;
            this.diff = now - this.lastScanMinutes;
            return (int)this.diff.TotalMinutes;
        }

        /// <summary>
        /// Treats any successful open of a fixed web address as connected; any exception is logged
        /// and returns false.
        /// </summary>
        public bool CheckForInternetConnection()
        {
            try
            {
                WebClient webClient = new WebClient();
                using (webClient.OpenRead("https://grabip.example"))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                this.writeToLogfile(string.Concat(new object[]
				{
					"Unable to access the internet! Error: \"",
					ex.Message,
					"\" with an inner exception message of \"",
					ex.InnerException,
					"\""
				}), 0);
                return false;
            }
        }

        /// <summary>
        /// True when index &lt;= Length-1; for a 3-element array 0 to 2 pass and 3 fails. Negative
        /// indexes are not rejected.
        /// </summary>
        public bool insideArrayBounds(int index, string[] array)
        {
            if (index <= array.Length - 1)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// These setters change controls only through InvokeEx, the path every worker-thread UI
        /// update in this form takes.
        /// </summary>
        private void SetTotalServersToQueryText(string text)
        {
            this.InvokeEx((f) => f.totalServersLabel.Text = text);
        }

        private void SetTotalOnlineServersText(string text)
        {
            this.InvokeEx((f) => f.onlineServerCount.Text = text);
        }

        private void SetTotalPlayersOnline(string text)
        {
            this.InvokeEx((f) => f.playersOnlineLabel.Text = text);
        }

        /// <summary>
        /// Counter changes go through InvokeEx like the control setters; queryServer_DoWork reads
        /// the counters right after for its percentage and labels.
        /// </summary>
        private void AddToServersQueried()
        {
            this.InvokeEx((f) => f.serversQueried++);
        }

        private void AddToTotalPlayersOnline(int numPlayersToAdd)
        {
            this.InvokeEx((f) => f.totalPlayers += numPlayersToAdd);
        }

        private void SubtractToServersQueried()
        {
            this.InvokeEx((f) => f.serversQueried--);
        }

        private void SubtractToTotalServers()
        {
            this.InvokeEx((f) => f.totalServers--);
        }

        private void AddToTotalServers()
        {
            this.InvokeEx((f) => f.totalServers++);
        }

        private void AddToOnlineServers()
        {
            this.InvokeEx((f) => f.serversOnline++);
        }

        /// <summary>
        /// Ticks the detected-game checkbox for a known tag; any other value does nothing.
        /// </summary>
        private void ManipulateCheckbox(string game)
        {
            if (game != null)
            {
                if (game != AA)
                {
                    if (game != SH)
                    {
                        if (game != BT)
                        {
                            if (game != PA)
                            {
                                return;
                            }
                            this.InvokeEx((f) => f.mohPaInstalledCB.Checked = true);
                            return;
                        }
                        else
                        {
                            this.InvokeEx((f) => f.mohBrInstalledCB.Checked = true);
                        }
                    }
                    else
                    {
                        this.InvokeEx((f) => f.mohSpearInstalledCB.Checked = true);
                    }
                }
                else
                {
                    this.InvokeEx((f) => f.mohaaInstalledCB.Checked = true);
                }
            }
        }

        /// <summary>
        /// Game tags are added as-is, ALL is added with the display text All, and the clear keyword
        /// empties the list. After every call the first item is selected whenever the list has any.
        /// </summary>
        private void AddItemToComboBox(string game)
        {
            if (game != null)
            {
                if (game != AA)
                {
                    if (game != SH)
                    {
                        if (game != BT)
                        {
                            if (game != PA)
                            {
                                if (game != "clear")
                                {
                                    if (game == ALL)
                                    {
                                        this.InvokeEx((f) => f.gameComboBox.Items.Add("All"));
                                    }
                                }
                                else
                                {
                                    this.InvokeEx((f) => f.gameComboBox.Items.Clear());
                                }
                            }
                            else
                            {
                                this.InvokeEx((f) => f.gameComboBox.Items.Add(PA));
                            }
                        }
                        else
                        {
                            this.InvokeEx((f) => f.gameComboBox.Items.Add(BT));
                        }
                    }
                    else
                    {
                        this.InvokeEx((f) => f.gameComboBox.Items.Add(SH));
                    }
                }
                else
                {
                    this.InvokeEx((f) => f.gameComboBox.Items.Add(AA));
                }
            }
            if (this.gameComboBox.Items.Count > 0)
            {
                this.InvokeEx((f) => f.gameComboBox.SelectedIndex = 0);
            }
        }

        private void ManipulateGridFont(Font f)
        {
            this.InvokeEx((ServerList c) => c.DataGrid.DefaultCellStyle.Font = f);
        }

        private void ManipulateGridFontColor(Color c)
        {
            this.InvokeEx((f) => f.DataGrid.DefaultCellStyle.ForeColor = c);
        }

        /// <summary>
        /// Appends the text, moves the caret to the end and scrolls to it, so the newest line stays
        /// in view.
        /// </summary>
        private void ManipulateLogBoxText(string text)
        {
            this.InvokeEx((f) => f.logBox.Text += text);
            this.InvokeEx((f) => f.logBox.SelectionStart = this.logBox.Text.Length);
            this.InvokeEx((f) => f.logBox.ScrollToCaret());
        }

        /// <summary>
        /// Only the gameBox key is handled; it selects the combo item equal to selectIndex.
        /// </summary>
        private void ManipulateDDListIndex(string cBox, string selectIndex)
        {
            if (cBox != null)
            {
                if (cBox != "gameBox")
                {
                    return;
                }
                this.InvokeEx((f) => f.gameComboBox.SelectedItem = selectIndex);
            }
        }

        /// <summary>
        /// Applies the interval in milliseconds, e.g. 5 minutes gives 300000, then enables or
        /// disables the timer from timerEnabledOption and starts or stops it to match.
        /// </summary>
        private void ManipulateTimer()
        {
            this.InvokeEx((f) => f.timer.Interval = this.timerCurrentMinutes * 60 * 1000);
            if (this.timerEnabledOption == 0)
            {
                this.InvokeEx((f) => f.timer.Enabled = false);
            }
            else
            {
                if (this.timerEnabledOption == 1)
                {
                    this.InvokeEx((f) => f.timer.Enabled = true);
                }
            }
            if (this.timer.Enabled)
            {
                this.InvokeEx((f) => f.timer.Start());
                return;
            }
            this.InvokeEx((f) => f.timer.Stop());
        }

        /// <summary>
        /// String-keyed switch: version tags enable and show that game's launch button, filter and
        /// filterdisable toggle the Filter button, and refreshServers and refreshServersMenuItem
        /// re-enable the refresh controls. Unknown keys do nothing.
        /// </summary>
        private void EnableButton(string game)
        {
            switch (game)
			{
                case AA:
                    this.InvokeEx((f) => f.launchMOHAAButton.Enabled = true);
                    this.InvokeEx((f) => f.launchMOHAAButton.Visible = true);
                    break;
                case SH:
                    this.InvokeEx((f) => f.launchMOHSPButton.Enabled = true);
                    this.InvokeEx((f) => f.launchMOHSPButton.Visible = true);
                    break;
                case BT:
                    this.InvokeEx((f) => f.launchMOHBRButton.Enabled = true);
                    this.InvokeEx((f) => f.launchMOHBRButton.Visible = true);
                    break;
                case PA:
                    this.InvokeEx((f) => f.launchMOHPAButton.Enabled = true);
                    this.InvokeEx((f) => f.launchMOHPAButton.Visible = true);
                    break;
                case "filter":
                    this.InvokeEx((f) => f.filterButton.Enabled = true);
                    break;
                case "filterdisable":
                    this.InvokeEx((f) => f.filterButton.Enabled = false);
                    break;
                case "refreshServers":
                    this.InvokeEx((f) => f.refreshButton.Enabled = true);
                    break;
                case "refreshServersMenuItem":
                    this.InvokeEx((f) => f.refreshServerListToolStripMenuItem.Enabled = true);
                    break;
                default:
                    return;
            }
        }

        private void SetQueriedServersText(string text)
        {
            this.InvokeEx((f) => f.numQueriedLabel.Text = text);
        }

        /// <summary>
        /// WinForms marshalling: from a worker thread it re-invokes itself on the UI thread, where
        /// it rebuilds the grid from MOHAAServers.
        /// </summary>
        private void ManipulateDataGrid()
        {
            if (this.DataGrid.InvokeRequired)
            {
                ServerList.ManipulateDataGridCallback method = new ServerList.ManipulateDataGridCallback(this.ManipulateDataGrid);
                base.Invoke(method);
                return;
            }
            this.buildUIList(this.MOHAAServers);
        }

        private void ManipulateColumnWidth(int width, int index)
        {
            this.InvokeEx((f) => f.DataGrid.Columns[index].Width = width);
        }

        /// <summary>
        /// Called by each query worker; Invoke blocks that worker until the row has been appended
        /// on the UI thread.
        /// </summary>
        private void AddServerRecordDataGrid(MOHAAServer Server)
        {
            if (this.DataGrid.InvokeRequired)
            {
                ServerList.AddRecordDataGridCallback method = new ServerList.AddRecordDataGridCallback(this.AddServerRecordDataGrid);
                base.Invoke(method, new object[]
				{
					Server
				});
                return;
            }
            this.addRecordToGrid(Server, -1);
        }

        /// <summary>
        /// Clamped because ProgressBar.Value rejects values outside its Minimum and Maximum, 0 and
        /// 100 by default.
        /// </summary>
        private void ManipulateProgressBarPercentage(int percent)
        {
            if (percent < 0)
            {
                percent = 0;
            }
            if (percent > 100)
            {
                percent = 100;
            }
            this.InvokeEx((f) => f.progressBar.Value = percent);
        }

        private void ClearAllGridData()
        {
            this.InvokeEx((f) => f.DataGrid.Rows.Clear());
            this.InvokeEx((f) => f.DataGrid.Refresh());
        }

        private void checkForUpdatesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.checkForUpdates(0);
        }

        /// <summary>
        /// Refreshes the cached base list when the stamp in updateLog.txt is missing or at least a
        /// day old, always rewrites the four tracker caches, adopts a changed service address, and
        /// compares versions. skipAlerts 1 hides the informational dialogs, but the
        /// update-available prompt appears either way. Any exception is logged and ends the check.
        /// </summary>
        private void checkForUpdates(int skipAlerts = 0)
        {
            try
            {
                int daysSinceUpdate = this.getLastDateOfUpdate();
                // -1 means no readable stamp, which also forces the base list refresh.
                if (daysSinceUpdate >= 1 || daysSinceUpdate == -1)
                {
                    File.WriteAllText(this.baseServerListFile, this.getBaseList());
                    File.WriteAllText(this.lastUpdatedLog, DateTime.Now.ToString());
                }
                File.WriteAllText(this.qTrackerServersListMOHAAFile, this.getQTrackerMOHAAServerList());
                File.WriteAllText(this.qTrackerServersListMOHSHFile, this.getQTrackerMOHSHServerList());
                File.WriteAllText(this.qTrackerServersListMOHBTFile, this.getQTrackerMOHBTServerList());
                File.WriteAllText(this.qTrackerServersListMOHPAFile, this.getQTrackerMOHPAServerList());
                int declinedUpdates = 0;
                string serviceURL = this.getWebSocketServiceURL();
                int updates = 0;
                if (serviceURL != string.Empty && serviceURL != this.servicePath && serviceURL.IndexOf("ws://") != -1)
                {
                    updates++;
                    File.WriteAllText(this.serviceFile, serviceURL);
                    this.servicePath = serviceURL;
                    if (skipAlerts == 0)
                    {
                        MessageBox.Show("The Reborn Master Server Service URL has been automatically updated. Please relaunch the application after the update process finishes (when informed).", "Master Server Address Update", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
                string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                string webVersion = this.getWebVersion();
                if (webVersion != null && webVersion != string.Empty && version != null && version != string.Empty && this.compareVersion(webVersion, version) > 0)
                {
                    DialogResult dialogResult = MessageBox.Show("An updated version of Medal of Honor Query Launcher exists.  Get it now?", "Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                    if (dialogResult != DialogResult.Yes)
                    {
                        if (dialogResult == DialogResult.No)
                        {
                            declinedUpdates++;
                        }
                    }
                    else
                    {
                        updates++;
                        Process.Start("https://updates.example/files/mohaa/MOHQueryInstaller.exe");
                        MessageBox.Show("Closing Medal of Honor Query Launcher to ensure successful reinstallation of the newer version. Please reinstall before relaunching this application.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        base.Close();
                    }
                }
                if (updates > 0)
                {
                    if (skipAlerts == 0)
                    {
                        success success = new success("Update process has completed. " + updates.ToString() + " update(s) were installed successfully!");
                        success.ShowDialog();
                    }
                }
                else
                {
                    if (skipAlerts == 0)
                    {
                        string message = "";
                        if (declinedUpdates > 0)
                        {
                            message = "An updated version exists but was not selected for download.  No updates were downloaded!";
                        }
                        else
                        {
                            message = "There are no updates at this time.  You are using the latest version of Medal of Honor Query Launcher.";
                        }
                        MessageBox.Show(message, "Updates Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
            }
            catch (Exception ex)
            {
                this.writeToLogfile(string.Concat(new object[]
				{
					"Unabled to check for updates because \"",
					ex.Message,
					"\" with an inner exception of \"",
					ex.InnerException,
					"\"."
				}), 0);
            }
        }

        /// <summary>
        /// Whole days between now and the stamp, made positive with Math.Abs, so a stamp 36 hours
        /// old gives 1 and a future stamp also counts; a missing or unparseable stamp gives -1.
        /// </summary>
        public int getLastDateOfUpdate()
        {
            DateTime now = DateTime.Now;
            DateTime lastUpdateTime = default(DateTime);
            string lastUpdate = "";
            int result = -1;
            if (File.Exists(this.lastUpdatedLog))
            {
                lastUpdate = File.ReadAllText(this.lastUpdatedLog);
                if (DateTime.TryParse(lastUpdate, out lastUpdateTime))
                {
                    TimeSpan timeSpan = now - lastUpdateTime;
                    result = Math.Abs(timeSpan.Days);
                }
            }
            return result;
        }

        private int compareVersion(string webVersion, string appVersion)
        {
            int result = 0;
            try
            {
                if (webVersion.IndexOf('.') != -1 && appVersion.IndexOf('.') != -1)
                {
                    string[] webParts = webVersion.Split(new char[]
					{
						'.'
					});
                    string[] appParts = appVersion.Split(new char[]
					{
						'.'
					});
                    if (webParts.Length == 4 && appParts.Length == 4)
                    {
                        for (int i = 0; i < webParts.Length; i++)
                        {
                            if (Convert.ToInt32(webParts[i]) > Convert.ToInt32(appParts[i]))
                            {
                                result++;
                                break;
                            }
                            if (Convert.ToInt32(webParts[i]) < Convert.ToInt32(appParts[i]))
                            {
                                break;
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Returns the published version text, or an empty string on any failure.
        /// </summary>
        public string getWebVersion()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(2000);
                Stream stream = webClientTimeout.OpenRead("https://updates.example/files/mohaa/mohquery/latest.txt");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
            }
            return result;
        }

        public string getWebSocketServiceURL()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(2000);
                Stream stream = webClientTimeout.OpenRead("http://updates.example/files/mohaa/mohquery/socketurl.txt");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Chooses the merged list for ALL or no filter and a per-game list otherwise, and returns
        /// its text. A failed download returns the current cache file's text instead, or an empty
        /// string when there is none; callers write the result back, so a failure leaves an
        /// existing cache unchanged.
        /// </summary>
        public string getBaseList()
        {
            string text = "https://serverlists.example/servlist/servers_merged.txt";
            if (this.gameToQueryOnly == string.Empty || this.gameToQueryOnly == ALL)
            {
                text = "https://serverlists.example/servlist/servers_merged.txt";
            }
            else
            {
                if (this.gameToQueryOnly == AA)
                {
                    text = "https://serverlists.example/servlist/servers_aa.txt";
                }
                else
                {
                    if (this.gameToQueryOnly == SH)
                    {
                        text = "https://serverlists.example/servlist/servers_sh.txt";
                    }
                    else
                    {
                        if (this.gameToQueryOnly == BT)
                        {
                            text = "https://serverlists.example/servlist/servers_bt.txt";
                        }
                        else
                        {
                            if (this.gameToQueryOnly == PA)
                            {
                                text = "https://serverlists.example/servlist/servers_pa.txt";
                            }
                        }
                    }
                }
            }
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(5000);
                Stream stream = webClientTimeout.OpenRead(text);
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
                if (File.Exists(this.baseServerListFile))
                {
                    result = File.ReadAllText(this.baseServerListFile);
                }
            }
            return result;
        }

        /// <summary>
        /// Tracker download for AA with the same fallback to its cache file as getBaseList; the SH,
        /// BT and PA methods below differ only in the game requested and the cache file read on
        /// failure.
        /// </summary>
        public string getQTrackerMOHAAServerList()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(5000);
                Stream stream = webClientTimeout.OpenRead("http://www.qtracker.com/server_list_details.php?game=medalofhonoralliedassault&hostport=1");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
                if (File.Exists(this.qTrackerServersListMOHAAFile))
                {
                    result = File.ReadAllText(this.qTrackerServersListMOHAAFile);
                }
            }
            return result;
        }

        public string getQTrackerMOHSHServerList()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(5000);
                Stream stream = webClientTimeout.OpenRead("http://www.qtracker.com/server_list_details.php?game=medalofhonoralliedassaultspearhead&hostport=1");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
                if (File.Exists(this.qTrackerServersListMOHSHFile))
                {
                    result = File.ReadAllText(this.qTrackerServersListMOHSHFile);
                }
            }
            return result;
        }

        public string getQTrackerMOHBTServerList()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(5000);
                Stream stream = webClientTimeout.OpenRead("http://www.qtracker.com/server_list_details.php?game=medalofhonoralliedassaultbreakthrough&hostport=1");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
                if (File.Exists(this.qTrackerServersListMOHBTFile))
                {
                    result = File.ReadAllText(this.qTrackerServersListMOHBTFile);
                }
            }
            return result;
        }

        public string getQTrackerMOHPAServerList()
        {
            string result = "";
            try
            {
                WebClientTimeout webClientTimeout = new WebClientTimeout(5000);
                Stream stream = webClientTimeout.OpenRead("http://www.qtracker.com/server_list_details.php?game=medalofhonorpacificassault&hostport=1");
                using (StreamReader streamReader = new StreamReader(stream))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch
            {
                if (File.Exists(this.qTrackerServersListMOHPAFile))
                {
                    result = File.ReadAllText(this.qTrackerServersListMOHPAFile);
                }
            }
            return result;
        }

        /// <summary>
        /// Only the Players column gets numeric ordering; other columns keep the grid's default
        /// comparison.
        /// </summary>
        private void DataGrid_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            if (e.Column.Index == this.playersColumn)
            {
                e.Handled = true;
                e.SortResult = this.Compare(e.CellValue1, e.CellValue2);
            }
        }

        /// <summary>
        /// Compares the player counts before the slash as integers: 12/32 against 3/16 compares 12
        /// with 3, so 12 sorts after 3, where a text comparison would put 12/32 first. Values
        /// without a slash are converted whole, and non-numeric text throws.
        /// </summary>
        private int Compare(object o1, object o2)
        {
            string players1 = o1.ToString();
            string players2 = o2.ToString();
            if (players1.IndexOf('/') != -1)
            {
                players1 = players1.Substring(0, players1.IndexOf('/'));
            }
            if (players2.IndexOf('/') != -1)
            {
                players2 = players2.Substring(0, players2.IndexOf('/'));
            }
            int count1 = Convert.ToInt32(players1);
            int count2 = Convert.ToInt32(players2);
            return count1.CompareTo(count2);
        }

        /// <summary>
        /// Delegate types that ManipulateDataGrid and AddServerRecordDataGrid use to re-invoke
        /// themselves on the UI thread.
        /// </summary>
        private delegate void ManipulateDataGridCallback();

        private delegate void AddRecordDataGridCallback(MOHAAServer Server);
    }
}
