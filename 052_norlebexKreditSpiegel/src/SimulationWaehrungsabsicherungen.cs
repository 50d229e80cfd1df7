/*
 * Turns the currency hedges of an instrument mix into per-period schedules for the simulation.
 * Each hedge with positive nominal gets amount and price slots for every balance interval of the
 * interest parameters over the given years. Commitment-type hedges spread their nominal over the
 * periods their effective interval overlaps. Other types book the nominal in the period of their
 * effective end and the price in the period of their begin date. The schedules are combined with
 * the risk factors and definitions into one effect, or null when there are none.
 */
using System;

namespace norlebex.KreditSpiegel
{
    public static class SimulationWaehrungsabsicherungen
    {
        public static norlebex.Risikofaktor.EffectWaehrungsabsicherung Prepare(Evdavik.Aggr.InstrumentenBuendel.Mix mixe, KreditDoc kdoc, norlebex.Risikofaktor.IThreadedFaktoreninventar rf, int years, norlebex.Risikofaktor.RFDefinitions defs)
        {
            // The balance intervals of these parameters define the periods, and their count sizes
            // every schedule.
            var zp = kdoc.ZinsParam(years);

            var absis = new System.Collections.Generic.List<norlebex.Risikofaktor.Waehrungsabsicherung>();
            foreach (var member in mixe.Member)
            {
                // Only hedge members from a hedge collection count; all other members of the mix
                // are ignored.
                if (member.group is Waehrungsabsicherungen && member.member is Waehrungsabsicherung)
                {
                    Waehrungsabsicherung wa = (Waehrungsabsicherung)member.member;
                    // Hedges with zero or negative nominal are left out entirely.
                    if (wa.nominal > 0)
                    {
                        norlebex.Divers.Interval gerundetesErsterEffektivDatum = new norlebex.Divers.Interval(wa.Effektiv, wa.ende, true);
                        norlebex.Risikofaktor.WAType type = (norlebex.Risikofaktor.WAType)wa.type;
                        norlebex.Risikofaktor.Waehrungsabsicherung absicherung = new norlebex.Risikofaktor.Waehrungsabsicherung(wa.bezeichnung, type, zp.Bilanzintervalle.Length, wa.kurs, wa.waehrung, wa.auf);
                        for (int i = 0; i < zp.Bilanzintervalle.Length; i++)
                        {
                            var iv = zp.Bilanzintervalle[i];
                            if (type == norlebex.Risikofaktor.WAType.KZusage || type == norlebex.Risikofaktor.WAType.KZusageaba)
                            {
                                // Periods fully inside the effective interval get the full
                                // nominal. Partly covered periods get it prorated by overlap days
                                // over the length of one year from the period start; for example,
                                // 73 of 365 days gives 20 % of the nominal.
                                if (iv.OverlapsWith(gerundetesErsterEffektivDatum))
                                {
                                    if (DateTime.Compare(gerundetesErsterEffektivDatum.anfang, iv.anfang) <= 0 && DateTime.Compare(gerundetesErsterEffektivDatum.ende, iv.ende) >= 0)
                                        absicherung.SetBetrag(i, wa.nominal);
                                    else
                                        absicherung.SetBetrag(i, wa.nominal * iv.Intersect(gerundetesErsterEffektivDatum).Length.TotalDays / iv.anfang.AddYears(1).Subtract(iv.anfang).TotalDays);
                                }
                            }
                            else
                            {
                                // For the other types, the nominal goes to the period containing
                                // the effective end, and the price goes to the period containing
                                // the begin date. Both can land in the same period, and other
                                // periods are not set here.
                                if (iv.Contains(gerundetesErsterEffektivDatum.ende))
                                {
                                    absicherung.SetBetrag(i, wa.nominal);
                                }
                                if (iv.Contains(wa.begin))
                                {
                                    absicherung.SetPreis(i, wa.preis);
                                }
                            }
                        }
                        absis.Add(absicherung);
                    }
                }
            }
            // Callers get null rather than an empty effect when no hedge qualified.
            if (absis.Count == 0) return null;
            return new norlebex.Risikofaktor.EffectWaehrungsabsicherung(absis, rf, defs);
        }
    }
}
