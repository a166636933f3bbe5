/*
 * Chooses the Jstp transport. Pipe and Tcp are aliases for Pipes and Sockets.
 */
using System.Net.Sockets;
using System.Runtime.Serialization.Json;

namespace Sync.IPC.Jstp
{
    public enum JstpType
    {
        Pipes,
        Sockets,
        Pipe = Pipes,
        Tcp = Sockets,
    }
}
