namespace RiskExport
{
    /// <summary>
    /// Kind of a measure as stored in Massnahme.Art (0 none, 1 avoid, 2 reduce, 3 insurance =
    /// Massnahme.ArtVersicherung, 4 transfer otherwise).
    /// </summary>
    internal enum MassnahmenArt
    {
        Keine,
        Vermeiden,
        Vermindern,
        Versicherung,
        Überwälzen
    }
}
