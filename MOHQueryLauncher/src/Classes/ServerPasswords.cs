/*
 * Pairs a server IP string with a password string, with no checks.
 */
namespace MOHQueryLauncher.Classes
{
    public class ServerPasswords
    {
        public string ServerIP { get; set; }
        public string Password { get; set; }
    }
}
