// Stand-in for NetOffice's shared Office types (OfficeApi) that the Office stand-ins take.
namespace NetOffice.OfficeApi.Enums
{
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0,
        msoCTrue = 1
    }

    public enum MsoOrientation
    {
        msoOrientationHorizontal = 1,
        msoOrientationVertical = 2
    }
}
