/*
 * Holds one value-chain step with its action, relevance and rating, and turns the relevance/rating
 * pair into translated texts and a display color. Relevance (1..3) and rating (1..5) index shared
 * static tables of translation keys and colors. The key tables are translated once through the
 * central translator in LoadResources, which every text accessor triggers on first use. A zero or
 * negative relevance or rating yields an empty text or black. The step is identified by its action
 * string through IIdentifier, while WKette is a separate XML root that lists step and competence
 * names.
 */
using System;
using System.Drawing;
using System.Xml.Serialization;
using Evdavik;
using Services = Evdavik.Services;

namespace teldarel.data
{
    public class Wertschoepfungsstufe : IIdentifier
    {
        public string aktion;
        public int relevanz;
        public int bewertung;
        /// <summary>
        /// Die Kompetenz, die für die relevante Aktion erforderlich ist.
        /// </summary>
        public string kompetenz;
        /// <summary>Erfolgsfaktor, auf den die Aktivität einwirkt (1..4, -1 keiner), Mitarbeiter und Kosten der Aktivität (SYLETEC WKette1).</summary>
        public int einfluss = -1;
        public float MitarbeiterZahl;
        public float Kosten;

        /// <summary>
        /// Rows are relevanz-1 and columns bewertung-1, e.g. relevanz 3, bewertung 1 gives [2,0] =
        /// DarkGreen, while every entry of the relevanz 1 row is black.
        /// </summary>
        [XmlIgnore()]
        public static Color[,] beurteilungsfarben = new Color[3, 5] {
            { Color.Black, Color.Black, Color.Black, Color.Black, Color.Black },
            { Color.Green,Color.Black, Color.Black, Color.Black, Color.Red},
            { Color.DarkGreen, Color.Green, Color.Black, Color.Red, Color.Red }
        };

        /// <summary>
        /// Translation keys laid out like beurteilungsfarben; these are only read by LoadResources,
        /// which fills the m_ arrays with the translated texts.
        /// </summary>
        protected static string[,] s_beurteilungstexte = new string[,] { 
            { "WK.neutral", "WK.neutral", "WK.neutral", "WK.neutral", "WK.problematisch"}, 
            { "WK.gute Ausgangslage", "WK.neutral", "WK.neutral", "WK.problematisch", "WK.Schwäche" }, 
            { "WK.Stärke", "WK.gute Ausgangslage", "WK.problematisch", "WK.Schwäche", "WK.Schwäche" } };

        protected static string[] s_bewertungstexte = new string[] { "WK.sehr gut", "WK.gut", "WK.durchschnittlich", "WK.schlecht", "WK.sehr schlecht" };
        protected static string[] s_relevanztexte = new string[] { "WK.niedrig", "WK.mittel", "WK.hoch" };

        [XmlIgnore()]
        public static string[,] beurteilungstexte
        {
            get
            {
                if (m_beurteilungstexte == null)
                    LoadResources();
                return m_beurteilungstexte;
            }
        }

        /// <summary>
        /// Translated copies of the s_ key tables, null until LoadResources has run.
        /// </summary>
        protected static string[,] m_beurteilungstexte;
        protected static string[] m_bewertungstexte;
        protected static string[] m_relevanztexte;

        [XmlIgnore()]
        public static string[] bewertungstexte
        {
            get
            {
                if (m_bewertungstexte == null)
                    LoadResources();
                return m_bewertungstexte;
            }
        }
        [XmlIgnore()]
        public static string[] relevanztexte
        { 
            get 
            {
                if (m_relevanztexte == null)
                    LoadResources();
                return m_relevanztexte; } 
        }

        /// <summary>
        /// Each array is built with the same shape as its key table and filled by looking every key
        /// up in the translator; calling it again replaces all three arrays with fresh
        /// translations.
        /// </summary>
        public static void LoadResources()
        {
            m_relevanztexte = new string[s_relevanztexte.Length];
            m_bewertungstexte = new string[s_bewertungstexte.Length];
            m_beurteilungstexte = new string[s_beurteilungstexte.GetLength(0), s_beurteilungstexte.GetLength(1)];

            var tr = Services._CentralServices.Translator((Evdavik.ICentralServiceProvider)Central.Instance);
            for (int i = 0; i < m_relevanztexte.Length; i++)
            {
                m_relevanztexte[i] = tr[s_relevanztexte[i]];
            }
            for (int i = 0; i < m_bewertungstexte.Length; i++)
            {
                m_bewertungstexte[i] = tr[s_bewertungstexte[i]];
            }
            for (int i = 0; i < m_beurteilungstexte.GetLength(0); i++)
                for (int j = 0; j < m_beurteilungstexte.GetLength(1); j++)
                {
                    m_beurteilungstexte[i, j] = tr[s_beurteilungstexte[i, j]];
                }
        }

        public string RelevanzText()
        {
            if (m_relevanztexte == null)
                LoadResources();
            // relevanz 2 reads index 1, the translation of "WK.mittel"; relevanz above 3 lies
            // outside the three-entry table.
            if (relevanz > 0)
                return m_relevanztexte[relevanz - 1];
            return string.Empty;
        }



        public string BewertungsText()
        {
            // Testing the relevanz array is enough, because LoadResources fills all three arrays
            // at once.
            if (m_relevanztexte == null)
                LoadResources();
            if (bewertung > 0)
                return m_bewertungstexte[bewertung - 1];
            return string.Empty;
        }


        
        public string BeurteilungsText()
        {
            if (m_relevanztexte == null)
                LoadResources();
            // Both values must be positive, e.g. relevanz 2 and bewertung 5 read [1,4], the
            // translation of "WK.Schwäche".
            if (bewertung > 0 & relevanz > 0)
                return m_beurteilungstexte[relevanz - 1, bewertung - 1];
            return string.Empty;
        }



        /// <summary>
        /// No LoadResources call is needed here, since the color table is built in its static
        /// initializer.
        /// </summary>
        public Color BeurteilungsFarbe()
        {
            if (bewertung > 0 & relevanz > 0)
                return beurteilungsfarben[relevanz - 1, bewertung - 1];
            return Color.Black;
        }


        public Wertschoepfungsstufe Clone()
        {
            // Field-by-field copy; all instance fields are strings and numbers.
            return (Wertschoepfungsstufe)MemberwiseClone();
        }

        public object ID()
        {
            return aktion;
        }

        public bool IDEmpty()
        {
            // Only the empty string counts as empty; a null aktion returns false.
            return aktion == string.Empty;
        }

        public bool IDEquals(object keys)
        {
            return aktion.Equals(keys);
        }


        public Wertschoepfungsstufe()
        {
        }

        public Wertschoepfungsstufe(string aktion, int relevanz, int bewertung)
        {
            this.aktion = aktion;
            this.relevanz = relevanz;
            this.bewertung = bewertung;
        }

    }

    /// <summary>
    /// Each repeated "stufe" or "kompetenz" element becomes one entry of the matching array.
    /// </summary>
    [XmlRoot("wkette", IsNullable=true)]
    public class WKette
    {

        [XmlElement("stufe")]
        public string[] stufen;
        /// <summary>
        /// Die für die jeweilige Aktion erforderliche Kompetenz. Element ist optional.
        /// </summary>
        [XmlElement("kompetenz")]
        public string[] kompetenzen;
    }
}
