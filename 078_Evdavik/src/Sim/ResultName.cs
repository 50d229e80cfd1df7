using Evdavik.DropZone;
using System;
using System.Xml.Serialization;

namespace Evdavik.Sim
{
    /// <summary>
    /// Value key for a result, equal when period and alternative match and Name matches ignoring
    /// case; the three properties serialize as XML attributes.
    /// </summary>
    [Serializable]
    public struct ResultName : IEquatable<ResultName>, IComparable<ResultName>, IResultName, ICompetence
    {
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public int period { get; set; }
        [XmlAttribute]
        public int alternative { get; set; }

        [XmlIgnore]
        int ICompetence.thread => -1;

        public ResultName(string Name, int period, int alternative)
        {
            this.Name = Name;
            this.period = period;
            this.alternative = alternative;
        }

        public string OldName
        {
            // For example ("Load",0,0) gives "Load", ("Load",2,1) gives "Load_2_1" and
            // ("Load",0,1) gives "Load_0_1".
            get { return period == 0 && alternative == 0 ? Name : Name + "_" + period + "_" + alternative; }
        }

        public override bool Equals(object obj)
        {
            // Null or any other boxed type gives false.
            return (obj is ResultName) && Equals((ResultName)obj);
        }

        public override int GetHashCode()
        {
            // With a Name, only its case-insensitive hash counts, so keys differing just in period or
            // alternative collide. A null Name hashes period | alternative << 8 instead.
            return Name != null ? StringComparer.OrdinalIgnoreCase.GetHashCode(Name) : (0 | period | (alternative << 8));
        }

        public bool Equals(ResultName other)
        {
            // ("abc",1,0) equals ("ABC",1,0), which keeps this consistent with the
            // case-insensitive hash.
            return period == other.period
                && alternative == other.alternative
                && String.Equals(Name, other.Name, StringComparison.OrdinalIgnoreCase);
        }

        public override string ToString()
        {
            return String.Format("{0}; Period:{1}; Alt:{2}", Name, period, alternative);
        }

        public int CompareTo(ResultName other)
        {
            // Orders by Name ignoring case, then period, then alternative; a null Name sorts
            // before any non-null Name.
            int cmp = String.Compare(Name, other.Name, StringComparison.OrdinalIgnoreCase);

            if (cmp == 0)
            {
                cmp = period.CompareTo(other.period);
                if (cmp == 0)
                {
                    cmp = alternative.CompareTo(other.alternative);
                }
            }

            return cmp;
        }
    }
}
