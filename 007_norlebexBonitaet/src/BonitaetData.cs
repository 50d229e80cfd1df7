using System;

namespace norlebex.Bonitaet
{
    /// <summary>Credit-standing record of the counterparty (document member "Bonitaet"), edited in FormBonitaet, printed by the Bonität reports.</summary>
    public class BonitaetData
    {
        public string Analyst { get; set; }
        public string Abteilung { get; set; }
        public string Telefon { get; set; }
        public string Gerichtsstand { get; set; }
        public string Eigentümer { get; set; }
        public bool Konsolidierung { get; set; }
        public DateTime JAPer { get; set; } = DateTime.Today;
        public DateTime RatingPer { get; set; } = DateTime.Today;
        public DateTime KreditprüfungPer { get; set; } = DateTime.Today;
        public string Recommendation { get; set; }
        public string Sicherheit { get; set; }
        public string RatingHistorie { get; set; }
        public string CDS { get; set; }
        public double GrenzwertTNW { get; set; }
        public string GrenzwertEKQ { get; set; }
        public string ExternesRating { get; set; }
        public string GrenzwertRating { get; set; }
        /// <summary>Index into FormBonitaet.RatingGrund (0: no special treatment).</summary>
        public int RatingGrund { get; set; }
        /// <summary>Index into FormBonitaet.RatingNoten / RatingPoD.</summary>
        public int RatingNote { get; set; }
        public string KommentarRating { get; set; }
        public string KommentarCovenants { get; set; }
        public string KommentarAllg1 { get; set; }
        public string KommentarAllg2 { get; set; }
    }

    /// <summary>SuP risk profile (document member "SuP"): the business risk profile (one of RenderSuPGesamt.rows) and comments.</summary>
    public class SuPData
    {
        public string Profile { get; set; }
        public string KommentarAllg1 { get; set; }
        public string KommentarAllg2 { get; set; }
    }
}
