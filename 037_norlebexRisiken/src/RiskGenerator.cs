using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Documents;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>
    /// "Risiken generieren": replaces the document's risks by one risk per catalogue risk (with
    /// its category, field and catalogue number) and its insurances by one insurance per policy
    /// type of the insurance catalogue (each in every mix).
    /// </summary>
    public static class RiskGenerator
    {
        public static void GenerateRisikenundversicherungen(IDocument doc)
        {
            var katalog = Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Central.Instance));
            var risks = new List<Risiko>();
            foreach (var k in katalog?.katalog ?? new Risikokategorie[0])
                foreach (var f in k.risikofelder ?? new Risikofeld[0])
                    foreach (var r in f.katalog ?? new Katalogrisiko[0])
                        risks.Add(new Risiko { titel = r.titel_, cat = k.sign, feld = f.id, catnr = r.catnr, Risikobeschreibung = r.frage, Predefined = true });
            var ri = doc.Get(RI.Risikoinventar);
            ri.Risiken = new Risiko[0];
            ri.AddBulk(risks);

            var vs = doc.Get(RI.Versicherungen);
            vs.items = new teldarel.data.Versicherung[0];
            foreach (var kat in Versicherung.VersicherungExtension.versicherungskategorien.items)
                foreach (var police in kat.policen.DefaultIfEmpty(kat.name))
                    vs.Add(new teldarel.data.Versicherung { kategorie = kat.index, police = police });
        }
    }
}
