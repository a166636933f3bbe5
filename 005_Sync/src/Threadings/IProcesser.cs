using Sync.Common;

namespace Sync.Threadings {
    /// <summary>
    /// 处理器接口
    /// </summary>
    public interface IProcesser : IAbortable, IWaitable, IExecutable {

        /// <summary>
        /// 是否已进入
        /// </summary>
        bool IsEntered { get; }

        /// <summary>
        /// 处理执行
        /// </summary>
        void Enter ();

        /// <summary>
        /// 处理并退出
        /// </summary>
        void Exit (XResult ret);

    }

}
