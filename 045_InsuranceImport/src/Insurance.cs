/*
 * Holds one worksheet row as read by ExcelImporter, one property per column, with text columns
 * trimmed and the "VS-Nr." column stored in VersicherungsNummer.
 */
using System;

namespace InsuranceImport
{
    internal class Insurance
    {
        public string Deckungsumfang { get; set; }
        public double Versicherungssumme { get; set; }
        public double Selbstbehalt { get; set; }
        public double Höchstentschädigung { get; set; }
        public string Versicherer { get; set; }
        public string VersicherungsNummer { get; set; }
        public double Prämie { get; set; }
        public DateTime Beginn { get; set; }
        public DateTime Ende { get; set; }
        public string Besonderheiten { get; set; }
    }
}
