/*
 * Plain IP and port pair whose setters validate neither value.
 */
namespace MOHQueryLauncher.Classes
{
    public class JSONServer
    {
        public string Ip { get; set; }
        public int Port { get; set; }
    }
}
