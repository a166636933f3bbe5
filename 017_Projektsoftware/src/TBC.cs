namespace Projektsoftware
{
    /// <summary>
    /// Input-form field identifiers. COUNT must stay last, because its value equals the number of
    /// entries before it.
    /// </summary>
    public enum TBC
    {
        AuftragN1,
        AuftragN2,
        AuftragN3,
        AuftragG1,
        AuftragG2,
        AuftragG3,
        Nr,
        OZ1,
        OZ2,
        OZ3,
        BezeichnungBau,
        OZundKurzbeschr,
        Geraetetyp,
        Refl1,
        Refl2,
        LetzteKalib,
        Aufgestellt,
        FürAuftragN,
        FürAuftragG,
        Datum,
        PruefungFunktionsKontrolle,

        //The last entry to count all entries in the enum
        COUNT
    }
}
