namespace Calvinor.Common
{
    /// <summary>
    /// Empty class with a default constructor.
    /// </summary>
    class Stat
    {
        public Stat()
        {

        }
    }
}
