using System.Collections.Generic;
using Nano.Json;

namespace Sync.IPC.Jstp
{
	/// <summary>
	/// An incoming request: its "action" and "data"; Response answers the sender.
	/// </summary>
	public class JsonRequest
	{
		public JstpHost Host { get; }
		public JNode Json { get; }
		public string Action { get { return (string)Json["action"]; } }
		public JNode Data { get { return Json["data"]; } }
		public JsonResponse Response { get; }

		public JsonRequest(JstpHost host, JNode json)
		{
			Host = host;
			Json = json;
			Response = new JsonResponse(this);
		}

		public string Dumps()
		{
			return Json.Dump();
		}
	}

	public class JsonResponse
	{
		public JsonRequest Request { get; }

		public JsonResponse(JsonRequest request)
		{
			Request = request;
		}

		/// <summary>
		/// Sends the reply to the request's "from"; a one-way message (no "type") gets none.
		/// </summary>
		public void Done(string stat, JNode data, string message = "")
		{
			var json = Request.Json;
			if (json["type"] != "request")
				return;
			Request.Host.Output((string)json["from"], (string)json["id"], stat, data, message, 30000);
		}
	}

	/// <summary>
	/// Extra fields added to an outgoing message.
	/// </summary>
	public class JstpCollection : List<JField>
	{
	}
}
