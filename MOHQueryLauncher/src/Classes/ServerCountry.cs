/*
 * Pairs an IP-and-port string with a country string; nothing validates them.
 */
namespace MOHQueryLauncher.Classes
{
    public class ServerCountry
    {
        public string IPandPort { get; set; }
        public string Country { get; set; }
    }
}
