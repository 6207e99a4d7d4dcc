/*
 * Holds one player's name and ping as plain settable properties.
 */
namespace MOHQueryLauncher.Classes
{
    public class MOHAAPlayer
    {
        public string PlayerName { get; set; }
        public int PlayerPing { get; set; }
    }
}
