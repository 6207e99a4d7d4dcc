/*
 * Checks server queries against a FakeGameServer that answers status requests with a prepared
 * reply, or with nothing when given null. The tests cover how queryAServer and queryEachServer
 * turn a reply into server fields and how silence becomes an Offline server plus a log line. They
 * also cover how the master-server JSON is deduplicated, which addresses and ports
 * ValidationHelper accepts, and what QueryServerDebugTool displays.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MOHQueryLauncher.Classes;
using MOHQueryLauncher.Classes.Helpers;
using Xunit;

namespace MOHQueryLauncher.Tests
{
    public class QueryTests
    {
        /// <summary>
        /// A shared reply with a map, game type, a maximum of 20 players, a version text and two
        /// player lines, each a ping followed by a quoted name.
        /// </summary>
        private static readonly string spearheadAnswer = FakeGameServer.StatusAnswer(
            "Omaha Beach", "obj/obj_team3", "Objective-Match", "20", "Medal of Honor Spearhead 2.15 linux-i386",
            "45 \"Pvt. Ryan\"", "130 \"Sgt. Horvath\"");

        [Fact]
        public void QueryAServerFillsTheServerFromItsStatusAnswer()
        {
            using (Sandbox sandbox = new Sandbox())
            using (FakeGameServer game = new FakeGameServer(spearheadAnswer))
            {
                ServerList serverList = sandbox.NewServerList();
                // A country entry keyed by the same address and port is what fills ServerCountry.
                serverList.ServerCountries.Add(new ServerCountry { IPandPort = game.Address, Country = "FR" });

                MOHAAServer server = serverList.queryAServer(game.Address);

                // Exactly one request must arrive, and it must begin with the getstatus prefix.
                Assert.StartsWith("\xFF\xFF\xFF\xFFgetstatus", game.Requests.Single());
                Assert.Equal("Online", server.Status);
                Assert.Equal("Omaha Beach", server.ServerName);
                Assert.Equal("obj/obj_team3", server.MapName);
                Assert.Equal("Objective-Match", server.GameType);
                Assert.Equal(ServerList.SH, server.Version);
                Assert.Equal(20, server.MaxPlayers);
                // NumPlayers is counted from the two player lines, and each line is split into a
                // name and a ping.
                Assert.Equal(2, server.NumPlayers);
                Assert.Equal(new[] { "Pvt. Ryan:45", "Sgt. Horvath:130" }, server.Players.Select(p => p.PlayerName + ":" + p.PlayerPing));
                Assert.Equal("FR", server.ServerCountry);
                Assert.Contains("Attempting to query Medal of Honor Server \"" + game.Address + "\"", File.ReadAllText(serverList.logFile));
            }
        }

        [Fact]
        public void AServerThatNeverAnswersIsOfflineAndTheFailureIsLogged()
        {
            using (Sandbox sandbox = new Sandbox())
            using (FakeGameServer game = new FakeGameServer(null))
            {
                ServerList serverList = sandbox.NewServerList();
                // Lowered to 300 so the wait for an answer that never comes stays short;
                // OptionsTests shows this value is in milliseconds.
                serverList.queryTimeout = 300;

                MOHAAServer server = serverList.queryAServer(game.Address);

                Assert.Equal("Offline", server.Status);
                // A failed query leaves ServerName null but sets Version to an empty string.
                Assert.Null(server.ServerName);
                Assert.Equal("", server.Version);
                Assert.Contains("Failed to query server \"" + game.Address + "\"! " + GenericHelper.getStartOfExceptionMessage(), File.ReadAllText(serverList.logFile));
            }
        }

        [Fact]
        public void EachGameIsToldApartByItsVersionText()
        {
            string[] versions = { "Medal of Honor Allied Assault 1.11", "Medal of Honor Breakthrough 2.40", "Medal of Honor Pacific Assault 1.0", "Some other game 1.0" };
            string[] games = { ServerList.AA, ServerList.BT, ServerList.PA, "" };
            using (Sandbox sandbox = new Sandbox())
            {
                for (int i = 0; i < versions.Length; i++)
                {
                    using (FakeGameServer game = new FakeGameServer(FakeGameServer.StatusAnswer("Server", "dm/mohdm1", "Free-For-All", "16", versions[i])))
                    {
                        // Only the port is taken from game.Address; the reply's version text alone
                        // decides Version, and an unknown game yields the empty string.
                        Assert.Equal(games[i], sandbox.NewServerList().queryEachServer("127.0.0.1", int.Parse(game.Address.Split(':')[1]))["Version"]);
                    }
                }
            }
        }

        [Fact]
        public void TheMasterServersAnswerAddsEachAddressOnce()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ServerList serverList = sandbox.NewServerList();

                // The JSON repeats one Ip and Port pair; the duplicate is skipped and first-seen
                // order is kept.
                serverList.getSocketServers("[{\"Ip\":\"203.0.113.5\",\"Port\":12203},{\"Ip\":\"198.51.100.7\",\"Port\":12300},{\"Ip\":\"203.0.113.5\",\"Port\":12203}]");

                Assert.Equal(new[] { "203.0.113.5:12203", "198.51.100.7:12300" }, serverList.MOHAAManualIPs);
            }
        }

        [Fact]
        public void OnlyPublicAddressesAreQueriedWithoutThePrivateServersOption()
        {
            Assert.True(ValidationHelper.IsValidIP("203.0.113.5"));
            // Paired with the fourth address in the list below, this pins the upper edge of the
            // 172 private range that IsValidIP rejects.
            Assert.True(ValidationHelper.IsValidIP("172.32.0.1"));
            foreach (string ip in new[] { "127.0.0.1", "10.1.2.3", "172.16.0.1", "172.31.255.255", "192.168.1.1", "169.254.0.1", "0.1.2.3", "224.0.0.1", "255.255.255.255" })
            {
                Assert.False(ValidationHelper.IsValidIP(ip), ip);
                // Each of these is well formed, so genericIPValidator accepts it, while IsValidIP
                // refuses loopback, private, link-local, zero-network, multicast and broadcast
                // addresses.
                Assert.True(ValidationHelper.genericIPValidator(ip), ip);
            }
            foreach (string notAnAddress in new[] { "1.2.3", "256.1.1.1", "1.2.3.4.5", "a.b.c.d", "" })
            {
                // Too few or too many parts, an octet above 255, letters and the empty string all
                // fail the format check.
                Assert.False(ValidationHelper.genericIPValidator(notAnAddress), notAnAddress);
            }
            // 65535 is accepted, while 0 and 65536 just outside it are rejected.
            Assert.True(ValidationHelper.IsValidPort("65535"));
            Assert.False(ValidationHelper.IsValidPort("0"));
            Assert.False(ValidationHelper.IsValidPort("65536"));
        }

        [Fact]
        public void TheDebugToolShowsEveryKeyAServerAnswers()
        {
            using (Sandbox sandbox = new Sandbox())
            using (FakeGameServer game = new FakeGameServer(spearheadAnswer))
            using (QueryServerDebugTool tool = new QueryServerDebugTool(sandbox.NewServerList()))
            {
                tool.Show();
                UI.Find<TextBox>(tool, "addressTxt").Text = game.Address;
                UI.Find<Button>(tool, "queryButton").PerformClick();

                string shown = UI.Find<TextBox>(tool, "resultTxt").Text;
                // Each key is shown as "Key: value", and the player lines appear in their raw
                // ping-and-quoted-name form.
                foreach (string line in new[] { "ServerName: Omaha Beach", "MapName: obj/obj_team3", "GameType: Objective-Match", "Version: mohsh", "MaxPlayers: 20", "45 \"Pvt. Ryan\"", "130 \"Sgt. Horvath\"" })
                {
                    Assert.Contains(line, shown);
                }
            }
        }
    }
}
