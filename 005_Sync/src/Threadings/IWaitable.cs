namespace Sync.Threadings {
    /// <summary>
    /// 可等待接口
    /// </summary>
    public interface IWaitable {

        /// <summary>
        /// 等待,直到事件发生
        /// </summary>
        void Wait ();

    }

}
