using System.Runtime;

namespace Calvinor.Monitor
{
    /// <summary>
    /// Raised with the task id and the path of the changed file.
    /// </summary>
    public delegate void FileChanged(string id, string path);
}
