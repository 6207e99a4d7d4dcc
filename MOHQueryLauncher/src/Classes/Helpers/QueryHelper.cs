/*
 * Sends one UDP command to a game server and returns the text of the first datagram that comes
 * back. Bytes are converted with the encoding held in latin1. The command can be prefixed with the
 * four bytes in outOfBandHeader. Any failure, including a receive timeout, is returned as
 * GenericHelper's prefix plus the exception message instead of being thrown.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace MOHQueryLauncher.Classes.Helpers
{
    public static class QueryHelper
    {
        private static readonly byte[] outOfBandHeader = { 0xFF, 0xFF, 0xFF, 0xFF };
        private static readonly Encoding latin1 = Encoding.GetEncoding(28591);

        public static string QueryServerGetStatus(string serverIP, int serverPort, string command, bool addOutOfBandHeader, int timeoutMs, bool stripResponseHeader)
        {
            try
            {
                using (UdpClient udpClient = new UdpClient())
                {
                    udpClient.Client.ReceiveTimeout = timeoutMs;
                    udpClient.Connect(serverIP, serverPort);
                    byte[] request = latin1.GetBytes(command);
                    if (addOutOfBandHeader)
                    {
                        request = outOfBandHeader.Concat(request).ToArray();
                    }
                    udpClient.Send(request, request.Length);
                    IPEndPoint remoteEndPoint = null;
                    string response = latin1.GetString(udpClient.Receive(ref remoteEndPoint));
                    if (stripResponseHeader)
                    {
                        // Drops everything up to and including the first newline, e.g.
                        // "head\nbody" gives "body"; without a newline IndexOf returns -1, so the
                        // whole reply is kept.
                        response = response.Substring(response.IndexOf('\n') + 1);
                    }
                    return response;
                }
            }
            catch (Exception ex)
            {
                return GenericHelper.getStartOfExceptionMessage() + ex.Message;
            }
        }
    }
}
