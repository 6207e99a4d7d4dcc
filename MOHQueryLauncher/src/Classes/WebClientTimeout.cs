/*
 * WebClient that puts one fixed timeout in milliseconds on each request it creates, so synchronous
 * downloads such as GeoIPHelper's 2000 ms calls stop early instead of waiting for the default
 * limit.
 */
using System;
using System.Net;

namespace MOHQueryLauncher.Classes
{
    public class WebClientTimeout : WebClient
    {
        private readonly int timeout;

        public WebClientTimeout(int timeout)
        {
            this.timeout = timeout;
        }

        protected override WebRequest GetWebRequest(Uri address)
        {
            WebRequest webRequest = base.GetWebRequest(address);
            webRequest.Timeout = this.timeout;
            return webRequest;
        }
    }
}
