/*
 * Checks that joining a listed server, or pressing a play button, starts the right game executable
 * with the right arguments. Each test builds a ServerList in a Sandbox folder holding only the
 * chosen game binaries. It then compares the launches the sandbox recorded with the expected
 * command lines. WaitForLaunches returns every launch so far as one newline-terminated line each,
 * so later assertions repeat the earlier lines.
 */
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace MOHQueryLauncher.Tests
{
    // The games are started from ServerList's backslash paths: run these under MONO_IOMAP=all.
    public class LaunchTests
    {
        /// <summary>
        /// Sets both game-folder paths to the sandbox folder, where the requested binaries were
        /// just added.
        /// </summary>
        private static ServerList GameFolderServerList(Sandbox sandbox, params string[] games)
        {
            sandbox.AddGames(games);
            ServerList serverList = sandbox.NewServerList<ServerListWithoutStart>();
            serverList.MOHAAPath = sandbox.Folder;
            serverList.MOHPAPath = sandbox.Folder;
            return serverList;
        }

        [Fact]
        public void JoinStartsTheGameOfTheServersVersionWithConnect()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = GameFolderServerList(sandbox, ServerList.AABinary, ServerList.SHBinary, ServerList.PABinary))
            {
                // The two rows differ in ServerList.SH and ServerList.PA, and the expected lines
                // show each join picking the executable that matches its row.
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.SH, "US"), UI.Server("203.0.113.2:12300", "B", ServerList.PA, "US"));

                UI.ClickCell(serverList, serverList.joinColumn, 0);
                Assert.Equal("moh_spearhead.exe +connect 203.0.113.1:12203\n", sandbox.WaitForLaunches(1));
                UI.ClickCell(serverList, serverList.joinColumn, 1);
                Assert.Equal("moh_spearhead.exe +connect 203.0.113.1:12203\nmohpa.exe +connect 203.0.113.2:12300\n", sandbox.WaitForLaunches(2));
            }
        }

        [Fact]
        public void JoinWithPassRemembersThePasswordAndCancelStartsNothing()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = GameFolderServerList(sandbox, ServerList.AABinary))
            {
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.AA, "US"));

                // The dialog handler types a password and confirms; the launch line must end with
                // the password option built from that text.
                UI.AnswerModals(() => UI.ClickCell(serverList, serverList.joinWithPassColumn, 0), dialog =>
                {
                    UI.Find<TextBox>(dialog, "passwordTxt").Text = "hunter2";
                    UI.Find<Button>(dialog, "okButton").PerformClick();
                });
                Assert.Equal("MOHAA.exe +connect 203.0.113.1:12203 +set password hunter2\n", sandbox.WaitForLaunches(1));

                string offered = null;
                // Opening the dialog again must show the password remembered from the first join.
                UI.AnswerModals(() => UI.ClickCell(serverList, serverList.joinWithPassColumn, 0), dialog =>
                {
                    offered = UI.Find<TextBox>(dialog, "passwordTxt").Text;
                    UI.Find<Button>(dialog, "cancelButton").PerformClick();
                });
                Assert.Equal("hunter2", offered);
                // After cancelling, lastUsedPassword is expected empty even though
                // ServerPassword's cancel handler does not touch it. launched.txt must still hold
                // a single line, so nothing new was started.
                Assert.Equal("", serverList.lastUsedPassword);
                Assert.Single(File.ReadAllLines(sandbox.FilePath("launched.txt")));
            }
        }

        [Fact]
        public void AMissingGameAsksWhichInstalledGameToStart()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = GameFolderServerList(sandbox, ServerList.SHBinary))
            {
                // Only ServerList.SHBinary is in the sandbox and mohSpearInstalledCB is ticked,
                // while the row uses ServerList.BT, whose binary is absent.
                serverList.mohSpearInstalledCB.Checked = true;
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.BT, "US"));

                List<string> offered = new List<string>();
                // Only a PickGame dialog is answered; any other modal that appears is closed
                // unanswered.
                UI.AnswerModals(() => UI.ClickCell(serverList, serverList.joinColumn, 0), dialog =>
                {
                    if (dialog is PickGame)
                    {
                        // Collects which of the four game choices are enabled; only the one whose
                        // binary exists may be among them.
                        foreach (string radio in new[] { "mohaaRadio", "mohshRadio", "mohbtRadio", "mohpaRadio" })
                        {
                            if (UI.Find<RadioButton>(dialog, radio).Enabled)
                            {
                                offered.Add(radio);
                            }
                        }
                        UI.Find<Button>(dialog, "okButton").PerformClick();
                        return;
                    }
                    dialog.Close();
                });

                Assert.Equal(new[] { "mohshRadio" }, offered);
                // Confirming the only enabled choice must set selectedGameToLaunch and start that
                // game against the same address.
                Assert.Equal(ServerList.SH, serverList.selectedGameToLaunch);
                Assert.Equal("moh_spearhead.exe +connect 203.0.113.1:12203\n", sandbox.WaitForLaunches(1));
            }
        }

        [Fact]
        public void APickedGameThatIsAlsoMissingIsNotOfferedAgain()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = GameFolderServerList(sandbox))
            {
                // No binaries are added, yet mohBrInstalledCB is ticked, so the first pick is
                // confirmed and must not lead to a second PickGame; the cancel branch would close
                // one if it appeared.
                serverList.mohBrInstalledCB.Checked = true;
                UI.ShowServers(serverList, UI.Server("203.0.113.1:12203", "A", ServerList.BT, "US"));

                int picks = 0;
                UI.AnswerModals(() => UI.ClickCell(serverList, serverList.joinColumn, 0), dialog =>
                {
                    if (dialog is PickGame)
                    {
                        picks++;
                        UI.Find<Button>(dialog, picks == 1 ? "okButton" : "cancelButton").PerformClick();
                        return;
                    }
                    dialog.Close();
                });

                Assert.Equal(1, picks);
            }
        }

        [Fact]
        public void CancelledPickGameChoosesNothing()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = sandbox.NewServerList())
            {
                // A non-empty selection is set first so that cancelling PickGame can be seen to
                // clear it to the empty string.
                serverList.selectedGameToLaunch = ServerList.AA;
                PickGame pickGame = new PickGame(serverList);
                pickGame.Show();
                UI.Find<Button>(pickGame, "cancelButton").PerformClick();
                Assert.Equal("", serverList.selectedGameToLaunch);
            }
        }

        [Fact]
        public void PlayButtonsStartEachDetectedGameWithTheLaunchOptions()
        {
            using (Sandbox sandbox = new Sandbox())
            using (ServerList serverList = GameFolderServerList(sandbox, ServerList.AABinary, ServerList.BTBinary))
            {
                // An options line naming the sandbox folder, laid out like the fifteen fields the
                // Options dialog saves, is applied by getOptions before the window is shown.
                File.WriteAllText(serverList.optionsFile, sandbox.Folder + ",1,5,1,0,0,0,+set fs_game main,1,1,0,,,all," + sandbox.Folder);
                serverList.getOptions();
                serverList.Show();

                // launchMOHSPButton is expected disabled with only these two binaries present. The
                // expected line shows the two skip-intro options placed before the saved launch
                // parameters.
                Assert.False(UI.Find<Button>(serverList, "launchMOHSPButton").Enabled);
                UI.Find<Button>(serverList, "launchMOHBRButton").PerformClick();

                Assert.Equal("moh_breakthrough.exe +set cl_playintro 0 +set ui_console 1 +set fs_game main\n", sandbox.WaitForLaunches(1));
            }
        }
    }
}
