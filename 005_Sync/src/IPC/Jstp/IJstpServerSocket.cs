using System.Runtime.Serialization.Json;

namespace Sync.IPC.Jstp {
	/// <summary>
	/// Jstp server socket interface.
	/// </summary>
	public interface IIJstpServerSocket : IJstpSocket {

		/// <summary>
		/// Receive the specified data.
		/// </summary>
		/// <param name="data">Data.</param>
		string Receive ();
        /// <summary>
        /// Starts listening; returns false if no listener exists.
        /// </summary>
        bool Bind();
	}
	/// <summary>
	/// Jstp client socket interface.
	/// </summary>
	public interface IJstpClientSocket : IJstpSocket {

		/// <summary>
		/// Connect the specified timeout.
		/// </summary>
		/// <param name="timeout">Timeout.</param>
		bool Connect (int timeout);

		/// <summary>
		/// Send the specified data.
		/// </summary>
		/// <param name="data">Data.</param>
		void Send (string data);
	}
}
