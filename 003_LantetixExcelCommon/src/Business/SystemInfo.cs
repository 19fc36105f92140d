/*
 * Looks up this machine's host name through DNS and returns only its IPv4 addresses, as strings in
 * a list.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace Lantetix.Excel.Common.Business
{
	public static class SystemInfo
	{
		public static IEnumerable<string> GetLocalIPAddress()
		{
			return Dns.GetHostEntry(Dns.GetHostName())
				  .AddressList
				  .Where(ip => ip.AddressFamily == AddressFamily.InterNetwork)
				  .Select(ip => ip.ToString())
				  .ToList();
		}
	}
}
