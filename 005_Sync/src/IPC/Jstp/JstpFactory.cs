using Sync.Common.IPC.Jstp.Sockets;
using Sync.IPC.Jstp.Pipes;

namespace Sync.IPC.Jstp
{
	/// <summary>
	/// Makes the sockets of a transport: a pipe name, or an "ip:port" for Sockets.
	/// </summary>
	public static class JstpFactory
	{
		public static IIJstpServerSocket CreateServerSocket(string name, int maxInstanceCount, JstpType type)
		{
			if (type == JstpType.Pipes)
				return new JstpServerPipeSocket(name, maxInstanceCount);
			var ep = name.Split(':');
			return new JstpBSDServerSocket(ep[0], int.Parse(ep[1]), maxInstanceCount);
		}

		public static JstpConnection CreateConnection(JstpHost host, string id, string hostName, JstpType type)
		{
			if (type == JstpType.Pipes)
				return new JstpConnection(host, new JstpClientSocket(hostName), id);
			var ep = hostName.Split(':');
			return new JstpConnection(host, new JstpBSDClientSocket(ep[0], int.Parse(ep[1])), id);
		}
	}
}
