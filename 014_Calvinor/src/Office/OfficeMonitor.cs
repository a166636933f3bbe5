namespace Calvinor.Office
{
    /// <summary>
    /// Contract for a per-file monitor. openFile and CheckFileIsOpen both set the path that GetPath
    /// returns, and CheckFile reports a close through the callback given at construction.
    /// </summary>
    interface OfficeMonitor
    {
        /// <summary>
        /// 检查文件是否被关闭
        /// </summary>
        void CheckFile();
        /// <summary>
        /// 打开文件监控
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        bool openFile(string path, bool readOnly);

        /// <summary>
        /// 获取文件路径
        /// </summary>
        /// <returns></returns>
        string GetPath();

        /// <summary>
        /// 关闭文件
        /// </summary>
        void CloseFile();

        /// <summary>
        /// 检测文件是否已经打开
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        bool CheckFileIsOpen(string path);

        /// <summary>
        /// 是否打开
        /// </summary>
        /// <returns></returns>
        bool IsOpen();

        /// <summary>
        /// 设置id
        /// </summary>
        /// <param name="id"></param>
        void SetId(string id);
    }
}
