namespace Calvinor.Office
{
    /// <summary>
    /// Raised by a monitor with its id and path when its file is no longer found open.
    /// </summary>
    public delegate void FileCloseCallBack(string id, string path);
}
