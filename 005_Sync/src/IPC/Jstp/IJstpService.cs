using System.Runtime.Serialization.Json;

using Sync.IPC.Jstp;


namespace Sync.IPC.Jstp {
	/// <summary>
	/// Jstp service interface.
	/// </summary>
	public interface IJstpService {
		/// <summary>
		/// Handles one request and fills resp.
		/// </summary>
		bool Service(JsonRequest req, JsonResponse resp);
	}
}
