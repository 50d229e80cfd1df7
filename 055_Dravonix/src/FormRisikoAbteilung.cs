/*
 * Risk editing form scoped to one department: the department string given at construction tags
 * every risk created through Neu_Click and also filters the list that RiskAt reads, so new risks
 * appear among the department's buttons.
 */
using norlebex.Risiken;
using teldarel.data;
using Evdavik;
using Evdavik.Controls;
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.BaseData;

namespace Dravonix
{
    public class FormRisikoAbteilung : FormRisikoKategorie
    {
        private string m_abteilung;
        public FormRisikoAbteilung(string abteilung) : base()
        {
            m_abteilung = abteilung;
        }

        protected override void Neu_Click(object sender, EventArgs e)
        {
            var member = new Risiko();
            member.DravonixAbteilung = m_abteilung;
            if (Kategorie != null)
                member.catnr = Kategorie.sign;
            if (Inventar != null)
                member.id = Inventar.GenerateID();
            // Passed by ref, so the title and activation below act on whatever instance add leaves
            // in member.
            Inventar.add( ref member);

            member.titel = Central.Instance.Get(Sole.Translator)["Risiko.unbenannt"];
            member.OnActivate(0);
        }

        /// <summary>The page lists the department's risks: its n-th button is the department's n-th risk.</summary>
        protected override Risiko RiskAt(int n)
        {
            // Matching ignores case, and ElementAtOrDefault yields null when n is past the
            // department's last risk.
            return Inventar.Risiken.Where(r => string.Equals(r.DravonixAbteilung, m_abteilung, StringComparison.OrdinalIgnoreCase)).ElementAtOrDefault(n);
        }


    }
}
