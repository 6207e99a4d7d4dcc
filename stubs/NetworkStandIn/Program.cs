// Stand-in for the network that the query launcher talks to, for machines without those hosts:
// the game servers (UDP status answers), the master server (WebSocket "getservers <game>"), and the web
// addresses the program names (connectivity check, update files, base and qtracker server lists,
// geolocation answers and flag pictures), all built from one data file (stubs/servers.json).
// Usage: NetworkStandIn <servers.json> <cert.pem> <key.pem> <blank flag picture> <websocket port>
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.Json;

var servers = JsonSerializer.Deserialize<List<GameServer>>(File.ReadAllText(args[0]), new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
var certificate = X509Certificate2.CreateFromPemFile(args[1], args[2]);
var flagPicture = File.ReadAllBytes(args[3]);
var webSocketPort = int.Parse(args[4]);
var webSocketAddress = "ws://127.0.0.1:" + webSocketPort + "/";
var versions = new Dictionary<string, string>
{
    ["mohaa"] = "Medal of Honor Allied Assault 1.11 stand-in",
    ["mohsh"] = "Medal of Honor Spearhead 2.15 stand-in",
    ["mohbt"] = "Medal of Honor Breakthrough 2.40 stand-in",
    ["mohpa"] = "Medal of Honor Pacific Assault 1.0 stand-in",
};
var masterGames = new Dictionary<string, string> { ["mohaa"] = "mohaa", ["mohaas"] = "mohsh", ["mohaab"] = "mohbt", ["mohpa"] = "mohpa" };
var listGames = new Dictionary<string, string> { ["aa"] = "mohaa", ["sh"] = "mohsh", ["bt"] = "mohbt", ["pa"] = "mohpa" };
var qtrackerGames = new Dictionary<string, string>
{
    ["medalofhonoralliedassault"] = "mohaa",
    ["medalofhonoralliedassaultspearhead"] = "mohsh",
    ["medalofhonoralliedassaultbreakthrough"] = "mohbt",
    ["medalofhonorpacificassault"] = "mohpa",
};

foreach (var server in servers.Where(s => !s.Offline))
{
    _ = AnswerStatusQueries(server);
}

string AddressLines(string game) =>
    string.Concat(servers.Where(s => game == null || s.Game == game).Select(s => s.Address + "\n"));

string CountryOf(string ip) =>
    servers.FirstOrDefault(s => s.Address.Split(':')[0] == ip)?.Country;

var builder = WebApplication.CreateBuilder();
builder.Logging.ClearProviders();
builder.WebHost.ConfigureKestrel(kestrel =>
{
    kestrel.Listen(IPAddress.Loopback, 80);
    kestrel.Listen(IPAddress.Loopback, 443, listen => listen.UseHttps(certificate));
    kestrel.Listen(IPAddress.Loopback, webSocketPort);
});
var app = builder.Build();
app.UseWebSockets();
app.Use(async (context, next) =>
{
    if (!context.WebSockets.IsWebSocketRequest)
    {
        await next();
        return;
    }
    using var socket = await context.WebSockets.AcceptWebSocketAsync();
    var buffer = new byte[4096];
    while (true)
    {
        var received = await socket.ReceiveAsync(buffer, CancellationToken.None);
        if (received.MessageType == WebSocketMessageType.Close)
        {
            await socket.CloseAsync(WebSocketCloseStatus.NormalClosure, "", CancellationToken.None);
            return;
        }
        var words = Encoding.UTF8.GetString(buffer, 0, received.Count).Split(' ', StringSplitOptions.RemoveEmptyEntries);
        var game = words.Length == 2 && words[0] == "getservers" ? masterGames.GetValueOrDefault(words[1]) : null;
        var answer = servers.Where(s => game != null && s.Game == game)
            .Select(s => new { Ip = s.Address.Split(':')[0], Port = int.Parse(s.Address.Split(':')[1]) });
        await socket.SendAsync(JsonSerializer.SerializeToUtf8Bytes(answer), WebSocketMessageType.Text, true, CancellationToken.None);
    }
});
app.MapGet("/", (HttpContext context) => context.Connection.RemoteIpAddress.ToString());
app.MapGet("/files/mohaa/mohquery/latest.txt", () => "1.0.0.0");
app.MapGet("/files/mohaa/mohquery/socketurl.txt", () => webSocketAddress);
app.MapGet("/servlist/servers_{list}.txt", (string list) =>
    list == "merged" ? Results.Text(AddressLines(null)) : listGames.TryGetValue(list, out var game) ? Results.Text(AddressLines(game)) : Results.NotFound());
app.MapGet("/server_list_details.php", (string game) =>
    qtrackerGames.TryGetValue(game ?? "", out var name) ? Results.Text(AddressLines(name)) : Results.NotFound());
app.MapGet("/json/{ip}", (string ip) => Results.Json(new { countryCode = CountryOf(ip) ?? "" }));
// Every country code gets the same picture, the file from the fourth argument, sent as image/png
// although the path names a .gif, whereas a flag service gives each country its own picture.
app.MapGet("/flags/x/{code}.gif", (string code) => Results.Bytes(flagPicture, "image/png"));
app.MapGet("/{ip:regex(^\\d+\\.\\d+\\.\\d+\\.\\d+$)}", (string ip) => CountryOf(ip) ?? "XX");
Console.WriteLine("Network stand-in: " + servers.Count + " game servers, master server at " + webSocketAddress);
app.Run();

async Task AnswerStatusQueries(GameServer server)
{
    var address = server.Address.Split(':');
    using var udp = new UdpClient(new IPEndPoint(IPAddress.Parse(address[0]), int.Parse(address[1])));
    while (true)
    {
        var request = await udp.ReceiveAsync();
        if (!Encoding.Latin1.GetString(request.Buffer).Contains("getstatus"))
        {
            continue;
        }
        var answer = new StringBuilder("\xFF\xFF\xFF\xFFstatusResponse\n");
        answer.Append($"\\sv_hostname\\{server.Name}\\mapname\\{server.Map}\\g_gametypestring\\{server.GameType}");
        answer.Append($"\\sv_maxclients\\{server.MaxPlayers}\\version\\{versions[server.Game]}\n");
        foreach (var player in server.Players)
        {
            answer.Append($"{player.Ping} \"{player.Name}\"\n");
        }
        var bytes = Encoding.Latin1.GetBytes(answer.ToString());
        await udp.SendAsync(bytes, bytes.Length, request.RemoteEndPoint);
    }
}

class GameServer
{
    public string Address { get; set; }
    public string Game { get; set; }
    public string Name { get; set; }
    public string Map { get; set; }
    public string GameType { get; set; }
    public int MaxPlayers { get; set; }
    public string Country { get; set; }
    public List<Player> Players { get; set; } = new();
    public bool Offline { get; set; }
}

class Player
{
    public string Name { get; set; }
    public int Ping { get; set; }
}
