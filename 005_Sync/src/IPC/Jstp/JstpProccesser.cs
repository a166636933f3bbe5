using Nano.Json;
using Sync.Common;
using Sync.Threadings;

namespace Sync.IPC.Jstp
{
	/// <summary>
	/// Handles one incoming Jstp message on a worker of its host.
	/// </summary>
	public abstract class JstpProccesser : Processer
	{
		public JstpHost Host { get; }
		public JsonRequest Request { get; protected set; }
		public JsonResponse Response { get; protected set; }

		public JstpProccesser(JstpHost host, JNode req) : base(host)
		{
			Host = host;
			Request = new JsonRequest(host, req);
		}
	}
}
