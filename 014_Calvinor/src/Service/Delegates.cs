namespace Calvinor.Service
{
    /// <summary>
    /// Delegate that carries a single message string.
    /// </summary>
    public delegate void ServiceDlg(string message);
}
