using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace teldarel.data
{
    /// <summary>
    /// Relevance class of a risk, 1 (lowest) to 5 (highest); 0 means not rated.
    /// </summary>
    [Serializable]
    public struct relevanz : IComparable<relevanz>, IEquatable<relevanz>
    {
        public int Value;
        public relevanz(int value) { Value = value; }
        /// <summary>Classes 4 and 5 count as high.</summary>
        public bool IsHigh => Value >= 4;
        /// <summary>A class of the five-class scale (1 to 5).</summary>
        public bool IsValid5 => Value >= 1 && Value <= 5;
        public int CompareTo(relevanz other) => Value.CompareTo(other.Value);
        public bool Equals(relevanz other) => Value == other.Value;
        public override bool Equals(object obj) => obj is relevanz r && Equals(r);
        public override int GetHashCode() => Value;
        public static bool operator ==(relevanz a, relevanz b) => a.Value == b.Value;
        public static bool operator !=(relevanz a, relevanz b) => a.Value != b.Value;
        public static implicit operator int(relevanz r) => r.Value;
        public override string ToString() => Value.ToString();
    }

    /// <summary>
    /// Base of the relevance scale: the base quantity (basis) and its value (wert), the class
    /// limits as fractions of wert and the user's own class labels.
    /// </summary>
    [Serializable]
    public class RisikoRelevanz
    {
        public string basis = "";
        public double wert;
        public float limit12 = 0.01f, limit23 = 0.05f, limit34 = 0.1f, limit45 = 0.2f, limit56 = 0.5f;
        public string CustomText1, CustomText2, CustomText3, CustomText4, CustomText5;

        /// <summary>True when no usable base value was entered.</summary>
        public bool werterror() => double.IsNaN(wert) || wert <= 0;

        /// <summary>Upper limit of a class as a fraction of the base; class 5 ends at limit56.</summary>
        public double RelevanzObergrenze(relevanz r)
        {
            switch (r.Value)
            {
                case 1: return limit12;
                case 2: return limit23;
                case 3: return limit34;
                case 4: return limit45;
                case 5: return limit56;
                default: return 0.0;
            }
        }

        /// <summary>Lower end of a logarithmic axis over the classes: a tenth of the first limit.</summary>
        public double LogScaleMin() => limit12 / 10.0;
    }

    /// <summary>
    /// The relevance scale of a document's RisikoRelevanz: class limits as fractions of the base,
    /// class labels from the user's texts or the catalogue.
    /// </summary>
    public class RisikoRelevanzSkala : IRisikoRelevanzSkala
    {
        private readonly RisikoRelevanz m_relevanz;
        public RisikoRelevanzSkala(RisikoRelevanz relevanz) { m_relevanz = relevanz ?? new RisikoRelevanz(); }
        public double RelevanzObergrenzeProzent(relevanz r) => m_relevanz.RelevanzObergrenze(r);
        public double RelevanzUntergrenzeProzent(relevanz r) => r.Value <= 1 ? 0.0 : m_relevanz.RelevanzObergrenze(new relevanz(r.Value - 1));
        public string RelevanzText(relevanz r) => new norlebex.Risiken.data.RisikoRelevanzTextService(m_relevanz).RelevanzText(r);
    }

    /// <summary>
    /// Inventory of the document's risks. Keeps the order of the risks; raises RiskInsert,
    /// RiskDelete and RiskBulkOperation so the tree nodes follow.
    /// </summary>
    [Serializable]
    public class Risikoinventar
    {
        /// <summary>Position the risks act on when they name no other position.</summary>
        public static string Risikoposition = "risikoposition";

        protected List<Risiko> m_risiken = new List<Risiko>();
        public norlebex.Risiken.data.SortOrder ScenarioSortOrder = norlebex.Risiken.data.SortOrder.Descending;

        public delegate void RiskInsertHandler(Risiko risk, Risiko childbefore);
        public delegate void RiskDeleteHandler(Risiko risk);
        [field: NonSerialized] public event RiskInsertHandler RiskInsert;
        [field: NonSerialized] public event RiskDeleteHandler RiskDelete;
        [field: NonSerialized] public event Action RiskBulkOperation;

        public Risiko[] Risiken
        {
            get => m_risiken.ToArray();
            set { m_risiken = value == null ? new List<Risiko>() : value.ToList(); RiskBulkOperation?.Invoke(); }
        }

        /// <summary>A new id, one above the largest numeric id in use.</summary>
        public string GenerateID()
        {
            int max = 0;
            foreach (var r in m_risiken)
                if (int.TryParse(r.id, out int n) && n > max) max = n;
            return (max + 1).ToString();
        }

        /// <summary>Appends the risk, giving it an id when it has none.</summary>
        public void add(ref Risiko risk)
        {
            if (string.IsNullOrEmpty(risk.id) || RiskByID(risk.id) != null) risk.id = GenerateID();
            m_risiken.Add(risk);
            RiskInsert?.Invoke(risk, null);
        }

        /// <summary>Appends the risk at the end; a risk already in the inventory is moved there (sourceDeleted).</summary>
        public void add(ref Risiko risk, ref bool sourceDeleted) => InsertBefore(risk, null, ref sourceDeleted);

        public void Clear() { m_risiken.Clear(); RiskBulkOperation?.Invoke(); }

        /// <summary>Appends many risks as AddBulk does (an import: the views rebuild once).</summary>
        public void AddRange(IEnumerable<Risiko> risks) => AddBulk(risks);

        /// <summary>Appends many risks (ids made unique) and tells the views once (RiskBulkOperation).</summary>
        public void AddBulk(IEnumerable<Risiko> risks)
        {
            foreach (var r in risks.ToList())
            {
                if (string.IsNullOrEmpty(r.id) || RiskByID(r.id) != null) r.id = GenerateID();
                m_risiken.Add(r);
            }
            RiskBulkOperation?.Invoke();
        }

        /// <summary>Adds the attachment lists of all risks and their measures.</summary>
        public void GetAllAttachments(Evdavik.Attachments.LinkCollection links)
        {
            foreach (var r in m_risiken)
            {
                links.Add(r.attId);
                foreach (var m in (r.praeventiv ?? new PraeventiveMassnahmen()).Cast<Massnahme>().Concat(r.reaktiv ?? new ReaktiveMassnahmen()))
                    links.Add(m.Attachments);
            }
        }

        /// <summary>
        /// Inserts risk before childbefore (at the end when childbefore is null or unknown). A risk
        /// already in the inventory is moved; sourceDeleted then tells the caller it was taken out.
        /// </summary>
        public void InsertBefore(Risiko risk, Risiko childbefore, ref bool sourceDeleted)
        {
            if (m_risiken.Contains(risk))
            {
                if (ReferenceEquals(risk, childbefore)) return;
                m_risiken.Remove(risk);
                RiskDelete?.Invoke(risk);
                sourceDeleted = true;
            }
            else if (string.IsNullOrEmpty(risk.id) || RiskByID(risk.id) != null)
                risk.id = GenerateID();
            int ix = childbefore == null ? -1 : m_risiken.IndexOf(childbefore);
            if (ix < 0) { m_risiken.Add(risk); childbefore = null; }
            else m_risiken.Insert(ix, risk);
            RiskInsert?.Invoke(risk, childbefore);
        }

        public void Delete(Risiko risk)
        {
            if (m_risiken.Remove(risk)) RiskDelete?.Invoke(risk);
        }

        public void Swap(int a, int b)
        {
            var t = m_risiken[a]; m_risiken[a] = m_risiken[b]; m_risiken[b] = t;
            RiskBulkOperation?.Invoke();
        }

        public Risiko RiskByID(string id) => m_risiken.FirstOrDefault(r => r.id == id);

        /// <summary>The risk taken from the catalogue entry with this number, or null.</summary>
        public Risiko RiskByCatNr(string catnr) => m_risiken.FirstOrDefault(r => string.Equals(r.catnr, catnr, StringComparison.OrdinalIgnoreCase));

        /// <summary>Risks of a category (by sign, ignoring case), in inventory order.</summary>
        /// <summary>
        /// Probability that at least one used risk of the category occurs, each with the
        /// probability pod[relevance - 1] of its relevance 1..5: 1 - product of (1 - pod).
        /// </summary>
        public double GesamtRisiko(float[] pod, string sign) =>
            1 - RiskByKategorie(sign).Where(r => !r.DoNotUse).Aggregate(1.0, (p, r) => p * (1 - pod[Math.Max(0, Math.Min(pod.Length - 1, r.Relevanz - 1))]));

        public IEnumerable<Risiko> RiskByKategorie(string sign) => m_risiken.Where(r => string.Equals(r.cat, sign, StringComparison.OrdinalIgnoreCase));

        /// <summary>The risks that carry loss data, i.e. that take part in the simulation.</summary>
        public IEnumerable<Risiko> RiskMitSchaden() => m_risiken.Where(r => !r.DoNotUse && r.HatSchaeden());
    }

}
