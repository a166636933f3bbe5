namespace Sync.Threadings {
    /// <summary>
    /// 处理器装箱接口
    /// </summary>
    public interface IProcessBox {

        /// <summary>
        /// 装载处理器
        /// </summary>
        void Put (IProcesser proc);

        /// <summary>
        /// 移除处理器
        /// </summary>
        bool Remove (IProcesser proc);
    }

}
