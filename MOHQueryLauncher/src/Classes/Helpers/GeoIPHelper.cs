/*
 * Resolves an IP to a two-letter country code through one of two web lookups, and downloads a flag
 * image for a code. Each request goes through WebClientTimeout with a 2000 ms limit. The two
 * lookups turn any failure into "unknown". Exceptions from the flag download reach the caller.
 */
using System;
using System.Drawing;
using System.IO;
using Newtonsoft.Json.Linq;

namespace MOHQueryLauncher.Classes.Helpers
{
    public static class GeoIPHelper
    {
        public const string GeoLookupAddress = "http://ip-api.com/json/{0}?fields=countryCode";
        public const string WIPManiaAddress = "http://api.wipmania.com/{0}";
        public const string FlagImageAddress = "http://www.geonames.org/flags/x/{0}.gif";
        private const string Unknown = "unknown";

        public static string GetCountryByGeoLookup(string ip)
        {
            try
            {
                string answer = new WebClientTimeout(2000).DownloadString(string.Format(GeoLookupAddress, ip));
                // A missing countryCode token casts to null, which the next line turns into
                // unknown, as it does an empty string.
                string code = (string)JObject.Parse(answer)["countryCode"];
                return string.IsNullOrEmpty(code) ? Unknown : code;
            }
            catch (Exception)
            {
                return Unknown;
            }
        }

        public static string GetCountryByIPWIPMania(string ip)
        {
            try
            {
                string code = new WebClientTimeout(2000).DownloadString(string.Format(WIPManiaAddress, ip)).Trim();
                // Only a two-character reply counts, e.g. " de\n" trims to "DE"; any longer text
                // yields unknown.
                return code.Length == 2 ? code.ToUpper() : Unknown;
            }
            catch (Exception)
            {
                return Unknown;
            }
        }

        public static Image GetCountryFlagImage(string countryCode)
        {
            byte[] picture = new WebClientTimeout(2000).DownloadData(string.Format(FlagImageAddress, countryCode.ToLower()));
            return Image.FromStream(new MemoryStream(picture));
        }
    }
}
