/*
 * Declares the contracts for handling and for dispatching a Message, each reporting its outcome as
 * a bool.
 */
using Nano.Json;
using Nano.Extensive;

namespace Sync.Common
{
    public interface IMessageHandler
    {
        bool Handle(Message msg);
    }

    public interface IMessageDispatcher
    {
        bool Dispatch(Message msg);
    }

    public delegate bool HandleMessage(Message msg);

}
