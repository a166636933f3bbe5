namespace Sync.Threadings {
    /// <summary>
    /// 可中止接口
    /// </summary>
    public interface IAbortable {

        /// <summary>
        /// 中止
        /// </summary>
        void Abort ();

        /// <summary>
        /// 是否中止
        /// </summary>
        bool IsAborted { get; }


    }

}
