namespace teldarel.data
{
    /// <summary>
    /// leer marks no selection in each of these enums.
    /// </summary>
    public enum VersicherungIst
    {
        vorhanden,
        InEinführung,
        InPlanung,
        nichtVersichert,
        leer
    }

    public enum VersicherungSoll
    {
        versichern,
        selbsttragen,
        versichernundselbsttragen,
        leer
    }

    /// <summary>
    /// Result of comparing target and actual insurance status.
    /// </summary>
    public enum VersicherungSollIstVergleich
    {
        Übereinstimmung,
        Überversicherung,
        RisikokostenPrüfen,
        Decklungslücke,
        ZukünftigÜberdeckung,
        AktuelleDeckungslücke,
        leer
    }
}
