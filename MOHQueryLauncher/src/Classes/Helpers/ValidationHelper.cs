/*
 * Checks user input: dotted IPv4 syntax, a stricter IP test that also rejects non-public ranges, a
 * port range and a plain integer parse.
 */
using System.Text.RegularExpressions;

namespace MOHQueryLauncher.Classes.Helpers
{
    public static class ValidationHelper
    {
        /// <summary>
        /// Each octet is 0 to 255 with no leading zero, so "01" and "256" fail.
        /// </summary>
        private static readonly Regex dottedIPv4 = new Regex("^(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9]?[0-9])(\\.(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9]?[0-9])){3}$");

        public static bool genericIPValidator(string ip)
        {
            return ip != null && dottedIPv4.IsMatch(ip);
        }

        public static bool IsValidIP(string ip)
        {
            if (!genericIPValidator(ip))
            {
                return false;
            }
            // The parses cannot fail, because the regex has already limited each octet to 0-255.
            string[] octets = ip.Split('.');
            int first = int.Parse(octets[0]);
            int second = int.Parse(octets[1]);
            // Rejects 0.x, the private 10.x range, loopback 127.x, and every first octet from 224
            // up.
            if (first == 0 || first == 10 || first == 127 || first >= 224)
            {
                return false;
            }
            if ((first == 172 && second >= 16 && second <= 31) || (first == 192 && second == 168) || (first == 169 && second == 254))
            {
                return false;
            }
            return true;
        }

        public static bool IsValidPort(string port)
        {
            int num;
            return int.TryParse(port, out num) && num >= 1 && num <= 65535;
        }

        public static bool isInteger(string text)
        {
            int num;
            return int.TryParse(text, out num);
        }
    }
}
