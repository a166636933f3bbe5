using Sync.Common;


namespace Sync.Threadings {
    /// <summary>
    /// 可执行接口
    /// </summary>
    public interface IExecutable {

        /// <summary>
        /// 执行
        /// </summary>
        XResult Execute ();
    }

}
