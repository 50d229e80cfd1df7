/*
 * Reads one spreadsheet row into an ImportRow and decides whether it is acceptable. ImportUserRow
 * walks the row left to right with the column cursor m_spalte, advancing once per column and
 * skipping description and grouping columns, 30 columns in all. isValid checks probabilities and
 * damage bounds both before and after adding the measure's deltas. It also checks the reputation
 * index range and that the department exists in the Dravonix catalogue.
 */
using System;
using Evdavik.Properties;

namespace Dravonix
{
    public class DravonixImportExcel : ImportExcel<ImportRow>
    {
        public DravonixImportExcel(Object[,] t, string range) : base(t, range) { }

        public override ImportRow ImportUserRow(int zeile)
        {
            ImportRow importrow = new ImportRow();

            // Every read is followed by m_spalte++, so adding or removing a read shifts every
            // later column; skipped columns still need their increment.
            importrow.LfdNr = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.ProzessID = GetString(zeile, m_spalte); m_spalte++;
            importrow.ProzessName = GetString(zeile, m_spalte); m_spalte++;
            importrow.RiskID = GetString(zeile, m_spalte); m_spalte++;
            importrow.RisikoName = GetString(zeile, m_spalte); m_spalte++;    //StrategieID, wird nicht importiert
            m_spalte++;    //Strategie Bezeichnung, wird nicht importiert
            m_spalte++;    //Aktiv
            importrow.Abteilung = GetString(zeile, m_spalte); m_spalte++;    //Verantwortung
            m_spalte++;    //Aggregationsgruppe, wird nicht importiert
            // Only an exact "X" marks the row as not used; unlike the type column, this cell is
            // not trimmed.
            importrow.DoNotUse = GetString(zeile, m_spalte) == "X"; m_spalte++;
            importrow.EintrWahrscheinlkeit = GetDouble(zeile, m_spalte, true); m_spalte++;
            string type = GetString(zeile, m_spalte).Trim();
            // The type cell is trimmed first. "G" selects a uniform damage, an empty cell selects
            // a triangular one, and any other value throws.
            if (type != "G" && !string.IsNullOrEmpty(type))
                throw new InvalidOperationException("invalid character");
            importrow.Gleichverteilt = type == "G";
            m_spalte++;
            importrow.FinanzSchadenMin = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.FinanzSchadenRel = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.FinanzSchadenMax = GetDouble(zeile, m_spalte, true); m_spalte++;
            m_spalte++;    //Beschreibung, wird nicht importiert
            importrow.RepIndex = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.RepC1 = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.RepC2 = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.RepC3 = GetDouble(zeile, m_spalte, true); m_spalte++;
            m_spalte++;    //Beschreibung, wird nicht importiert
            importrow.MassnahmenID = GetString(zeile, m_spalte); m_spalte++; 
            importrow.MassnahmeName = GetString(zeile, m_spalte); m_spalte++;
            importrow.PraeKosten = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.ReaKosten = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.MassEintrWahrscheinlkeit = GetDouble(zeile, m_spalte, true); m_spalte++; 
            importrow.MassFinanzSchadenMin = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.MassFinanzSchadenRel = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.MassFinanzSchadenMax = GetDouble(zeile, m_spalte, true); m_spalte++;
            importrow.MassRepIndex = GetDouble(zeile, m_spalte, true); m_spalte++;
            // The reputation deltas C1 to C3 are fixed here rather than read from the sheet.
            importrow.MassRepC1 = 0.0;
            importrow.MassRepC2 = 1.0;
            importrow.MassRepC3 = 0.0;

            return importrow;
        }

        public override bool isValid(ImportRow item)
        {
            bool valid = true;

            valid = valid && !string.IsNullOrEmpty(item.RisikoName);

            // The probability must stay within [0, 1] both with and without the measure delta. For
            // example, 0.3 with delta −0.1 gives 0.2 and passes, while delta 0.8 gives 1.1 and
            // fails.
            valid = valid && item.EintrWahrscheinlkeit >= 0.0 && item.EintrWahrscheinlkeit <= 1.0;
            valid = valid && item.EintrWahrscheinlkeit + item.MassEintrWahrscheinlkeit >= 0.0
                          && item.EintrWahrscheinlkeit + item.MassEintrWahrscheinlkeit <= 1.0;

            if (item.Gleichverteilt)
            {
                valid = valid && item.FinanzSchadenMin <= item.FinanzSchadenMax;
                valid = valid && item.FinanzSchadenMin + item.MassFinanzSchadenMin
                               <= item.FinanzSchadenMax + item.MassFinanzSchadenMax;
            }
            else
            {
                // Triangle bounds must be ordered min ≤ mode ≤ max both before and after the
                // deltas. For example, 10, 20, 30 with deltas −5, +15, 0 gives 5, 35, 30 and fails
                // the mode ≤ max check.
                valid = valid && item.FinanzSchadenMin <= item.FinanzSchadenRel;
                valid = valid && item.FinanzSchadenRel <= item.FinanzSchadenMax;
                valid = valid && item.FinanzSchadenMin + item.MassFinanzSchadenMin
                              <= item.FinanzSchadenRel + item.MassFinanzSchadenRel;
                valid = valid && item.FinanzSchadenRel + item.MassFinanzSchadenRel
                              <= item.FinanzSchadenMax + item.MassFinanzSchadenMax;
            }
                       
            // The reputation index must lie in [1, 5], which keeps the triangle ToRisiko builds
            // (min 1, mode and max RepIndex) ordered.
            valid = valid && item.RepIndex >= 1.0 && item.RepIndex <= 5.0;
            valid = valid && item.RepIndex + item.RepC2 >= 1.0 && item.RepIndex + item.RepC2 <= 5.0;

            var k = DravonixExtension.Katalog;
            // The department must exist in the catalogue, and Katalog is looked up again for each
            // row validated.
            valid = valid && k.ContainsAbteilung(item.Abteilung);
            return valid;
        }
    }
}
