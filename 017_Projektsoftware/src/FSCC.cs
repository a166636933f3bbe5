/*
 * Defines nineteen enum members whose implicit integer values run from zero for Titel to 18 for
 * FooterRight.
 */
namespace Projektsoftware
{
    public enum FSCC
    {
        Titel,
        Logo,
        AuftragN,
        AuftragG,
        Nr,
        OZ,
        Sheet,
        Description,
        ShortDescr,
        Measpoint,
        Nr2,
        Station,
        Axis,
        SingleMeas,
        Summeas,
        Comments,
        Result,
        FooterLeft,
        FooterRight,
    }
}
