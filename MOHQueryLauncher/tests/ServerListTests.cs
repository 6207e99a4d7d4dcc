/*
 * Drives the ServerList window through its own controls and click handlers against a temporary
 * folder, and checks what the grid, the favorites list and the clipboard hold afterwards. Each
 * test builds a ServerListWithoutStart from a Sandbox so its Load work never runs. It fills the
 * window with servers made by UI.Server, shows them with UI.ShowServers, then acts through
 * UI.ClickCell, button clicks and UI.AnswerModals for dialogs that would otherwise block. Rows are
 * read back by their address column, so assertions list addresses in grid order. One test queries
 * a FakeGameServer over UDP on the loopback address, and one saves on exit and reads the files
 * back through a second window on the same sandbox.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MOHQueryLauncher.Classes;
using Xunit;

namespace MOHQueryLauncher.Tests
{
    public class ServerListTests
    {
        /// <summary>
        /// One player object reused by every server that needs players; the tests count entries in
        /// Players, and the filter test finds a server through this player's name.
        /// </summary>
        private static readonly MOHAAPlayer ryan = new MOHAAPlayer { PlayerName = "Pvt. Ryan", PlayerPing = 45 };

        [Fact]
        public void CountryHeaderSortsBothWaysAndPlayersSortByNumber()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
            {
                MOHAAServer germany = UI.Server("203.0.113.1:12203", "A", ServerList.AA, "DE", ryan, ryan, ryan, ryan, ryan, ryan, ryan, ryan, ryan, ryan);
                MOHAAServer australia = UI.Server("203.0.113.2:12203", "B", ServerList.SH, "AU", ryan, ryan, ryan, ryan, ryan, ryan, ryan, ryan, ryan);
                MOHAAServer canada = UI.Server("203.0.113.3:12203", "C", ServerList.BT, "CA");
                DataGridView grid = UI.ShowServers(serverList, germany, australia, canada);

                // A header click (row -1) on the country column sorts by code ascending: AU, CA,
                // DE, which are addresses .2, .3, .1 and differ from the order they were shown in.
                UI.ClickCell(serverList, serverList.countryColumn, -1);
                Assert.Equal(new[] { "203.0.113.2:12203", "203.0.113.3:12203", "203.0.113.1:12203" }, UI.Addresses(serverList, grid));
                // A second click on the same header reverses the order to DE, CA, AU.
                UI.ClickCell(serverList, serverList.countryColumn, -1);
                Assert.Equal(new[] { "203.0.113.1:12203", "203.0.113.3:12203", "203.0.113.2:12203" }, UI.Addresses(serverList, grid));
                // A header click on the game icon column must leave the rows as the last country
                // sort put them.
                UI.ClickCell(serverList, serverList.gameIconColumn, -1);
                Assert.Equal(new[] { "203.0.113.1:12203", "203.0.113.3:12203", "203.0.113.2:12203" }, UI.Addresses(serverList, grid));

                // Mono's grid never raises SortCompare: raise it as .NET's sort does, for two cells of the Players column.
                DataGridViewSortCompareEventArgs compare = new DataGridViewSortCompareEventArgs(grid.Columns[serverList.playersColumn], "10/32", "9/32", 0, 1);
                // OnSortCompare is protected, so reflection calls it; it raises SortCompare with
                // these arguments, and the program's handler sets Handled and SortResult.
                typeof(DataGridView).GetMethod("OnSortCompare", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { compare });
                Assert.True(compare.Handled);
                // As text, "10/32" sorts before "9/32" because '1' comes before '9', so a positive
                // result shows that 10 and 9 are compared as numbers.
                Assert.True(compare.SortResult > 0);
            }
        }

        [Fact]
        public void FilterFindsPlayersAndShowAllAndFavoritesOnlyRebuildTheList()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
            {
                // Load work is skipped in this subclass, so getOptions is called by hand; the
                // third test shows it reads what the exit handler saved in the sandbox files.
                serverList.getOptions();
                DataGridView grid = UI.ShowServers(serverList,
                    UI.Server("203.0.113.1:12203", "Omaha", ServerList.AA, "US", ryan),
                    UI.Server("203.0.113.2:12203", "Stalingrad", ServerList.SH, "RU"),
                    UI.Server("203.0.113.3:12203", "Ryan's Bridge", ServerList.BT, "GB"));

                // With the game choice on All, the filter covers the AA, SH and BT servers alike.
                UI.Find<ComboBox>(serverList, "gameComboBox").SelectedItem = "All";
                UI.Find<TextBox>(serverList, "filterTxt").Text = "ryan";
                // Lower-case "ryan" matches .1 through its player Pvt. Ryan and .3 through the
                // name Ryan's Bridge, while .2 has neither; the filter must therefore ignore case
                // and look at both server names and player names.
                UI.Find<Button>(serverList, "filterButton").PerformClick();
                Assert.Equal(new[] { "203.0.113.1:12203", "203.0.113.3:12203" }, UI.Addresses(serverList, grid));

                // Emptying the text brings all three rows back without a button click, so the text
                // change alone rebuilds the list.
                UI.Find<TextBox>(serverList, "filterTxt").Text = "";
                Assert.Equal(3, grid.Rows.Count);

                // The favorite goes into the list directly, with no star click, so the favorites
                // button must read MOHAAFavoriteIPs at the moment it is pressed.
                serverList.MOHAAFavoriteIPs.Add("203.0.113.2:12203");
                UI.Find<Button>(serverList, "showFavsButton").PerformClick();
                Assert.Equal(new[] { "203.0.113.2:12203" }, UI.Addresses(serverList, grid));
            }
        }

        [Fact]
        public void StarCellTogglesAFavoriteAndExitSavesWhatTheNextStartReads()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
                {
                    UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.AA, "US"), UI.Server("203.0.113.2:12203", "B", ServerList.AA, "US"));
                    // Three star clicks: row 0 adds .1, row 1 adds .2, and row 0 again removes .1,
                    // which leaves only .2.
                    UI.ClickCell(serverList, serverList.favoriteColumn, 0);
                    UI.ClickCell(serverList, serverList.favoriteColumn, 1);
                    UI.ClickCell(serverList, serverList.favoriteColumn, 0);
                    Assert.Equal(new[] { "203.0.113.2:12203" }, serverList.MOHAAFavoriteIPs);
                    // A password and a country for the remaining favorite, so the reload below
                    // checks all three kinds of saved data.
                    serverList.ServerPasswords.Add(new ServerPasswords { ServerIP = "203.0.113.2:12203", Password = "hunter2" });
                    serverList.ServerCountries.Add(new ServerCountry { IPandPort = "203.0.113.2:12203", Country = "SE" });

                    // The exit menu handler writes the files; this window is disposed at the end
                    // of the using block, before the second one is built.
                    serverList.exitToolStripMenuItem_Click(null, null);
                }

                // A plain ServerList on the same sandbox gets the same file paths; it is never
                // shown, so its Load does not run and getOptions does the reading.
                ServerList next = sandbox.NewServerList();
                next.getOptions();
                Assert.Equal(new[] { "203.0.113.2:12203" }, next.MOHAAFavoriteIPs);
                Assert.Equal("hunter2", next.ServerPasswords.Single(p => p.ServerIP == "203.0.113.2:12203").Password);
                Assert.Equal("SE", next.ServerCountries.Single(c => c.IPandPort == "203.0.113.2:12203").Country);
            }
        }

        [Fact]
        public void RefreshCellQueriesTheServerAgainButOnlyOnceInTenSeconds()
        {
            using (Sandbox sandbox = new Sandbox())
            using (FakeGameServer game = new FakeGameServer(FakeGameServer.StatusAnswer("New name", "dm/mohdm2", "Team-Match", "16", "Medal of Honor Allied Assault 1.11", "80 \"Cpl. Upham\"")))
            using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
            {
                serverList.ServerCountries.Add(new ServerCountry { IPandPort = game.Address, Country = "US" });
                DataGridView grid = UI.ShowServers(serverList, UI.Server(game.Address, "Old name", ServerList.AA, "US"));

                // The refresh click queries the fake server over UDP, and the assertions right
                // after it expect the new answer to be in the row by the time the click returns.
                UI.ClickCell(serverList, serverList.refreshColumn, 0);
                Assert.Equal("New name", grid.Rows[0].Cells[4].Value);
                // One player line in the answer and sv_maxclients 16 give 1/16, in place of the
                // counts UI.Server set.
                Assert.Equal("1/16", grid.Rows[0].Cells[serverList.playersColumn].Value);

                List<string> asked = new List<string>();
                // An immediate second click is refused: one modal titled Info shows and is closed,
                // and the fake server still holds only the first request.
                UI.AnswerModals(() => UI.ClickCell(serverList, serverList.refreshColumn, 0), dialog => { asked.Add(dialog.Text); dialog.Close(); });
                Assert.Equal(new[] { "Info" }, asked);
                Assert.Single(game.Requests);
            }
        }

        [Fact]
        public void ShowPlayersListsTheSelectedServersPlayers()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
            {
                MOHAAPlayer horvath = new MOHAAPlayer { PlayerName = "Sgt. Horvath", PlayerPing = 130 };
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "Empty", ServerList.AA, "US"), UI.Server("203.0.113.2:12203", "Omaha", ServerList.AA, "US", ryan, horvath));
                Button showPlayers = UI.Find<Button>(serverList, "showPlayersButton");
                // Column 4 is clicked only to select a row; row 0 has no players (UI.Server leaves
                // Players null), so the button stays disabled until row 1, which has two players,
                // is selected.
                UI.ClickCell(serverList, 4, 0);
                Assert.False(showPlayers.Enabled);
                UI.ClickCell(serverList, 4, 1);
                Assert.True(showPlayers.Enabled);

                string title = null;
                List<string> players = null;
                // The players dialog is modal, so it is read and closed from inside AnswerModals;
                // items must keep the order of the server's Players list, each as name then ping.
                UI.AnswerModals(() => showPlayers.PerformClick(), dialog =>
                {
                    title = dialog.Text;
                    players = UI.Find<ListView>(dialog, "playersList").Items.Cast<ListViewItem>().Select(i => i.SubItems[0].Text + ":" + i.SubItems[1].Text).ToList();
                    dialog.Close();
                });
                Assert.Equal("Players in Omaha", title);
                Assert.Equal(new[] { "Pvt. Ryan:45", "Sgt. Horvath:130" }, players);
            }
        }

        [Fact]
        public void CopyButtonsPutTheOnlineOrOfflineAddressesOnTheClipboard()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>())
            {
                // An offline server with no name, no country and an empty version, so the online
                // copy has a row it must skip.
                MOHAAServer offline = UI.Server("203.0.113.2:12203", null, "", null);
                offline.Status = "Offline";
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.AA, "US"), offline, UI.Server("203.0.113.3:12203", "C", ServerList.SH, "US"));

                List<string> confirmed = new List<string>();
                // The online copy shows a confirmation dialog, which is answered with its OK
                // button after its message is recorded.
                UI.AnswerModals(() => UI.Find<Button>(serverList, "copyOnlineAddresses").PerformClick(), dialog =>
                {
                    confirmed.Add(UI.Find<Label>(dialog, "messageLabel").Text);
                    UI.Find<Button>(dialog, "okButton").PerformClick();
                });
                // Addresses come in grid order, each followed by \r\n, and the offline .2 is left
                // out.
                Assert.Equal("203.0.113.1:12203\r\n203.0.113.3:12203\r\n", Clipboard.GetText());
                // The offline copy's dialog is closed without being recorded, so confirmed holds
                // only the online message.
                UI.AnswerModals(() => UI.Find<Button>(serverList, "copyOfflineButton").PerformClick(), dialog => dialog.Close());
                Assert.Equal("203.0.113.2:12203\r\n", Clipboard.GetText());
                Assert.Equal(new[] { "Online server IP addresses have been copied to the clipboard!" }, confirmed);
            }
        }
    }
}
