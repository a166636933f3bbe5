/*
 * Contracts for routing IPC requests and for starting and stopping hosted services.
 */
using Sync.IPC;
using Sync.IPC.Jstp;


namespace Sync.Win.Service
{
    public interface IRouter
    {
        bool Handle(IPCResponse resp);
    }


    public interface IService : IJstpService
    {
        void Init(MainServer svr);
        void Uninit(MainServer svr);
    }
}
