/*
 * These are result types for a rating cockpit, marked for XML serialization. A base result holds
 * an ID, a float rating and a scale string derived from that rating. One subtype nests
 * per-perspective results, and another holds key figures that each carry a light, an angle and a
 * value. A container groups five results.
 */
using System;
using Evdavik.Render;
using Evdavik.Services;
using System.Xml.Serialization;

namespace teldarel.rating.RatingCockpit
{
    public class RatingResult
    {
        [XmlAttribute]
        public string ID { get; set; }

        [XmlAttribute]
        public float Rating { get; set; }

        /// <summary>
        /// The setter is empty because XmlSerializer only writes properties that have a public
        /// setter. Any value read back from XML is discarded, and the getter always recomputes SuP
        /// from Rating.
        /// </summary>
        [XmlAttribute]
        public string SuP 
        {
            get
            {
                return BaseRatingData.R15_To_Scale(Rating);
            }
            [Obsolete("for serialization only")]
            set
            {
            }
        }
    }

    public class EPResult:RatingResult
    {
        [XmlElement]
        public RatingResult[] Perspektive { get; set; }
    }

    public class FRKennzahl
    {
        [XmlAttribute]
        public string Kennzahl { get; set; }

        [XmlAttribute]
        public AmpelLight Light { get; set; }

        [XmlAttribute]
        public Double Angle { get; set; }

        [XmlAttribute]
        public double Wert { get; set; }
    }
    public class FRResult:RatingResult
    {
        [XmlElement]
        public FRKennzahl[] Kennzahl { get; set; }
    }

    public class RatingCockpitResult
    {
        public RatingResult Banken { get; set; }

        public RatingResult Branchen { get; set; }

        public RatingResult Risiken { get; set; }

        public EPResult Erfolgspotentiale { get; set; }

        public FRResult Finanzrating { get; set; }
    }
}
