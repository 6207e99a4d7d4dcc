/*
 * Checks that the Options, ManualAdd and column-width settings survive a trip through files in a
 * fresh Sandbox and back through getOptions. Each test writes a file or saves through a dialog,
 * then calls getOptions on a ServerList and checks the fields it filled. The checks show which
 * values are kept, raised, converted or dropped on the way in.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace MOHQueryLauncher.Tests
{
    public class OptionsTests
    {
        [Fact]
        public void PreferencesAreSavedAsOneLineThatGetOptionsApplies()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                // Both binaries are added so that the folder typed for each game holds that game
                // when getOptions reads the paths back.
                sandbox.AddGames(ServerList.AABinary, ServerList.PABinary);
                ServerList serverList = sandbox.NewServerList();
                using (Options options = new Options(serverList))
                {
                    options.Show();
                    UI.Find<TextBox>(options, "mohaaPathTxt").Text = sandbox.Folder;
                    UI.Find<TextBox>(options, "mohpaPathTxt").Text = sandbox.Folder;
                    UI.Find<CheckBox>(options, "skipIntroCB").Checked = true;
                    UI.Find<CheckBox>(options, "showEmptyCB").Checked = false;
                    UI.Find<CheckBox>(options, "showPrivateCB").Checked = true;
                    UI.Find<CheckBox>(options, "useQTrackerCB").Checked = true;
                    UI.Find<NumericUpDown>(options, "refreshMinutesNum").Value = 12;
                    UI.Find<NumericUpDown>(options, "queryTimeoutNum").Value = 3;
                    UI.Find<TextBox>(options, "launchParamsTxt").Text = "+set fs_game main";
                    UI.Find<ComboBox>(options, "gameComboBox").SelectedItem = ServerList.SH;
                    UI.Find<Button>(options, "saveButton").PerformClick();
                }

                // Saving writes one comma-separated line of fifteen fields: the folder appears at
                // both ends, and the combo box selection is the second-to-last field.
                Assert.Equal(sandbox.Folder + ",1,12,0,0,0,1,+set fs_game main,3,1,1,,,mohsh," + sandbox.Folder, File.ReadAllText(serverList.optionsFile));
                serverList.getOptions();
                Assert.Equal(sandbox.Folder, serverList.MOHAAPath);
                Assert.Equal(sandbox.Folder, serverList.MOHPAPath);
                // Skip intro works by putting the cl_playintro and ui_console options before the
                // saved parameters, and a trailing space is appended.
                Assert.Equal("+set cl_playintro 0 +set ui_console 1 +set fs_game main ", serverList.launchParams);
                Assert.Equal(12, serverList.timerCurrentMinutes);
                Assert.Equal(0, serverList.showEmptyServers);
                Assert.Equal(1, serverList.showPrivateServers);
                // The timeout is saved in seconds and read back in milliseconds, so 3 becomes
                // 3000.
                Assert.Equal(3000, serverList.queryTimeout);
                Assert.Equal(1, serverList.useQTracker);
                Assert.Equal(ServerList.SH, serverList.gameToQueryOnly);
                // The installed boxes follow the binaries present: ServerList.SHBinary was never
                // added, so its box stays clear.
                Assert.True(serverList.mohaaInstalledCB.Checked);
                Assert.True(serverList.mohPaInstalledCB.Checked);
                Assert.False(serverList.mohSpearInstalledCB.Checked);

                using (Options options = new Options(serverList))
                {
                    options.Show();
                    // The reopened dialog must start from the values getOptions applied.
                    Assert.True(UI.Find<CheckBox>(options, "skipIntroCB").Checked);
                    UI.Find<CheckBox>(options, "skipIntroCB").Checked = false;
                    UI.Find<CheckBox>(options, "useQTrackerCB").Checked = false;
                    UI.Find<Button>(options, "saveButton").PerformClick();
                }
                serverList.getOptions();
                Assert.Equal(0, serverList.skipIntro);
                Assert.Equal(0, serverList.useQTracker);
                // With skip intro off, the two intro options disappear and only the saved
                // parameters with their trailing space remain.
                Assert.Equal("+set fs_game main ", serverList.launchParams);
            }
        }

        [Fact]
        public void CancelledPreferencesWriteNothing()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList serverList = sandbox.NewServerList();
                using (Options options = new Options(serverList))
                {
                    options.Show();
                    UI.Find<CheckBox>(options, "skipIntroCB").Checked = true;
                    UI.Find<Button>(options, "cancelButton").PerformClick();
                }
                // Cancel must not create the options file at all.
                Assert.False(File.Exists(serverList.optionsFile));
            }
        }

        [Fact]
        public void GetOptionsKeepsOnlyAGameFolderThatHoldsTheGameAndARefreshOfFiveMinutesOrMore()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList serverList = sandbox.NewServerList();
                File.WriteAllText(serverList.optionsFile, sandbox.Folder + ",0,4,1,1,0,0,,0,0,0,,,all," + sandbox.Folder);

                // The folder holds no game binaries, so both paths come back empty. The refresh of
                // 4 is raised to 5, timerEnabledOption ends at 0 and the timeout resolves to 1500.
                serverList.getOptions();

                Assert.Equal("", serverList.MOHAAPath);
                Assert.Equal("", serverList.MOHPAPath);
                Assert.Equal(5, serverList.timerCurrentMinutes);
                Assert.Equal(0, serverList.timerEnabledOption);
                Assert.Equal(1500, serverList.queryTimeout);
                Assert.False(serverList.mohaaInstalledCB.Checked);
            }
        }

        [Fact]
        public void FavoritesComeFirstAndOnlyDottedAddressesAreQueued()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList serverList = sandbox.NewServerList();
                // The favorites file mixes a dotted address with a host name, and only the dotted
                // one survives.
                File.WriteAllText(serverList.favoriteServerListFile, "198.51.100.7:12300\nmohserver.example:12203\n");
                // The manual list adds a duplicate, a space-padded copy, an octet above 255, an
                // entry without a port and a non-address, none of which are queued; the
                // private-range entry is kept.
                File.WriteAllText(serverList.manualServerListFile, "203.0.113.5:12203\nnot-an-address:12203\n198.51.100.7:12300\n300.1.1.1:12203\n 203.0.113.5:12203 \n10.0.0.2:12203\n127.0.0.1\n");

                serverList.getOptions();

                Assert.Equal(new[] { "198.51.100.7:12300" }, serverList.MOHAAFavoriteIPs);
                // The favorite comes first, and its repeat in the manual file is not added again.
                Assert.Equal(new[] { "198.51.100.7:12300", "203.0.113.5:12203", "10.0.0.2:12203" }, serverList.MOHAAManualIPs);
            }
        }

        [Fact]
        public void SpecifiedServersAreSavedToServersTxtAndQueued()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList serverList = sandbox.NewServerList();
                File.WriteAllText(serverList.manualServerListFile, "203.0.113.5:12203");
                using (ManualAdd manualAdd = new ManualAdd(serverList))
                {
                    manualAdd.Show();
                    TextBox servers = UI.Find<TextBox>(manualAdd, "serversTxt");
                    // ManualAdd loads the existing servers file into its text box, and the
                    // CRLF-separated list saved below is read back by getOptions in its typed
                    // order.
                    Assert.Equal("203.0.113.5:12203", servers.Text);
                    servers.Text = "203.0.113.5:12203\r\n198.51.100.7:12300";
                    UI.Find<Button>(manualAdd, "saveButton").PerformClick();
                }

                serverList.getOptions();
                Assert.Equal(new[] { "203.0.113.5:12203", "198.51.100.7:12300" }, serverList.MOHAAManualIPs);
            }
        }

        [Fact]
        public void ColumnWidthsAreSavedWhenChangedAndRestoredByGetOptions()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList first = sandbox.NewServerList();
                // Changing one column width writes the whole width list at once with no save step,
                // and the other twelve keep their unchanged widths.
                UI.Find<DataGridView>(first, "DataGrid").Columns[4].Width = 321;
                Assert.Equal("50,50,50,50,321,150,90,90,75,50,75,50,75", File.ReadAllText(first.columnPreferencesFile));

                ServerList second = sandbox.NewServerList();
                // A fresh ServerList only picks the saved width up through getOptions.
                second.getOptions();
                Assert.Equal(321, UI.Find<DataGridView>(second, "DataGrid").Columns[4].Width);
            }
        }
    }
}
