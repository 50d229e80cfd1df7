/*
 * Reads and writes the display text of relevance classes 1 to 5, preferring custom texts stored on
 * a RisikoRelevanz over the catalog's option text. The catalog is either passed in or looked up by
 * the relevance's basis in the central risk category catalog. Writing the catalog's own text or an
 * empty value clears the custom text, so later reads fall back to the catalog.
 */
using System;
using Evdavik;
using Evdavik.Services;

namespace norlebex.Risiken.data
{
    public class RisikoRelevanzTextService
    {
        private readonly teldarel.data.RisikoRelevanz m_relevanz;

        private readonly teldarel.data.IRisikoRelevanzKatalog m_katalog;

        public RisikoRelevanzTextService(teldarel.data.RisikoRelevanz relevanz, teldarel.data.IRisikoRelevanzKatalog katalog)
        {
            m_relevanz = relevanz;
            m_katalog = katalog;
        }

        public RisikoRelevanzTextService(teldarel.data.RisikoRelevanz relevanz)
        {
            m_relevanz = relevanz;
            // relevanz must not be null here, since its basis is read for the one-time catalog
            // lookup.
            m_katalog = Central.Instance.Catalog().RisikoKategorien().FindRelevanz(relevanz.basis);
        }

        /// <summary>
        /// Class values outside 1 to 5 have no custom text and so always get the catalog's option.
        /// </summary>
        public string RelevanzText(teldarel.data.relevanz relevanz)
        {
            string customText;
            switch (relevanz.Value)
            {
                case 1:
                    customText = m_relevanz.CustomText1;
                    break;
                case 2:
                    customText = m_relevanz.CustomText2;
                    break;
                case 3:
                    customText = m_relevanz.CustomText3;
                    break;
                case 4:
                    customText = m_relevanz.CustomText4;
                    break;
                case 5:
                    customText = m_relevanz.CustomText5;
                    break;
                default:
                    customText = null;
                    break;
            }

            if (string.IsNullOrEmpty(customText))
                return m_katalog.Option(relevanz);

            // Stored texts are returned trimmed.
            return customText.Trim();
        }

        /// <summary>
        /// Input is trimmed before comparing and the match ignores case: if the option is 'Low', an
        /// input of ' low ' clears the custom text instead of storing it.
        /// </summary>
        public void SetRelevanzText(teldarel.data.relevanz relevanz, string text)
        {
            if (text != null)
                text = text.Trim();

            string upath;
            // Bei Umbenennung in den Standardtext der Option oder bei leerer Eingabe wird der custom Text entfernt
            if (string.Equals(text, m_katalog.Option(relevanz), StringComparison.OrdinalIgnoreCase) ||
                string.IsNullOrEmpty(text))
            {
                upath = null;
            }
            else
            {
                upath = text;
            }

            // A class value outside 1 to 5 changes nothing.
            switch (relevanz.Value)
            {
                case 1:
                    m_relevanz.CustomText1 = upath;
                    break;
                case 2:
                    m_relevanz.CustomText2 = upath;
                    break;
                case 3:
                    m_relevanz.CustomText3 = upath;
                    break;
                case 4:
                    m_relevanz.CustomText4 = upath;
                    break;
                case 5:
                    m_relevanz.CustomText5 = upath;
                    break;
            }
        }
    }
}
