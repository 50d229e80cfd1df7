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
        leer,
        // names used by 060 RiskExport: the same values; not assessed (no insurance measure, or the
        // value excluded from the export) is the empty comparison (060 Match renders it with the Leer text)
        NichtBeurteilt = leer,
        Leer = leer,
        ZukünftigeÜberdeckung = ZukünftigÜberdeckung,
        Deckungslücke = Decklungslücke,
        AChtSCHUTZ_VERSTAERKEN = Übereinstimmung,
        BDECKUNG_VOLLSTAENDIG_NICHT_GEPRUEFT = RisikokostenPrüfen,
        CUEBERDECKUNG_ABBAUEN = Überversicherung,
        DUNTERDECKUNG_GESCHLOSSEN = Decklungslücke,
        ENACHHALTIGE_UEBERDECKUNG_AKZEPTIERT = ZukünftigÜberdeckung,
        FAKZEPTIERTE_UNTERDECKUNG = AktuelleDeckungslücke,
        GNICHT_GEPRUEFT = leer
    }
}
