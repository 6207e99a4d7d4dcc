/*
 * Mutable record of one server's query results: address, name, map, game type, version, status,
 * country, player counts, ping and players.
 */
using System.Collections.Generic;

namespace MOHQueryLauncher.Classes
{
    public class MOHAAServer
    {
        /// <summary>
        /// Setters keep nothing in step: this string is not derived from ServerIP and ServerPort,
        /// and NumPlayers is separate from Players.
        /// </summary>
        public string ServerIPAndPort { get; set; }
        public string ServerIP { get; set; }
        public int ServerPort { get; set; }
        public string ServerName { get; set; }
        public string MapName { get; set; }
        public string GameType { get; set; }
        public string Version { get; set; }
        public string Status { get; set; }
        public string ServerCountry { get; set; }
        public int MaxPlayers { get; set; }
        public int NumPlayers { get; set; }
        public int Ping { get; set; }
        public List<MOHAAPlayer> Players { get; set; }
    }
}
