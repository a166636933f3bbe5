using System.Runtime.Serialization.Json;

namespace Sync.IPC.Jstp {
    /// <summary>
    /// Jstp socket interface.
    /// </summary>
    public interface IJstpSocket {
        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>管道Name</value>
        string Name { get; }

        /// <summary>
        /// active true, other false.
        /// </summary>
        bool IsClosed { get; }

        /// <summary>
        /// 关闭通道
        /// 1. 释放数据资源
        /// 2. 释放并置空非托管资源，方便GC回收
        /// 3. 释放线程资源(包括:join， join等操作)
        /// 4. 设置通道关闭事件
        /// 5. 设置通道关闭标志IsClosed
        /// 6. 将对象进入垃圾队列
        /// </summary>
        /// <returns>The close.</returns>
        void Close ();
    }
}
