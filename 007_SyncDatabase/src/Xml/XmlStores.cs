/*
 * Contracts for data files that open (creating by default), close and delete, plus XML cache,
 * flush and document access.
 */
namespace Sync.Database.Xml
{
    public interface IDataFile
    {
        void Open(bool create = true);
        void Close();
        void Delete();
    }
    public interface IXmlDataFile : IDataFile
    {
        System.Xml.XmlWriter OpenCache();

        void Flush();

        System.Xml.XmlDocument OpenDocument();
    }
}
