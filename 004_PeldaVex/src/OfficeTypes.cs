namespace PeldaVex
{
    /// <summary>
    /// Word is 1 and Excel is 2. These select the branch in CreateEvrizaDocument; any other value
    /// prints nothing.
    /// </summary>
    public enum OfficeTypes
    {
        Word = 1,
        Excel
    }
}
