namespace Metrics
{
    /// <summary>
    /// The Outlook ids of one e-mail and of the store that holds it.
    /// </summary>
    public struct EmailInfo
    {
        public string m_emailEntryID;
        public string m_storeEntryID;
    }

    /// <summary>
    /// The rows of one query: the first m_count entries of m_data.
    /// </summary>
    public struct EmailDataResult
    {
        public EmailData[] m_data;
        public int m_count;
    }
}
