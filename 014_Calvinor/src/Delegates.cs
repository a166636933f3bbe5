using System.Collections.Generic;

namespace Calvinor
{
    /// <summary>
    /// Callback that receives one incoming message string.
    /// </summary>
    public delegate void MessageReceive(string message);
    public delegate void ChangeCallBack(Dictionary<string, string> paths);
}
