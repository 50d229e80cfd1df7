/*
 * Determines the base value that relevance classes are scaled against and maps calculated values
 * to classes 1 to 5. A stored RisikoRelevanz is used as a manual base unless it is null or
 * werterror() is true; then DefaultBasisWert derives the base from industry data and revenue.
 * Failures are kept in Error and, when throwOnError is true, shown as a console alert without
 * throwing. Class bounds are Skala percentages multiplied by BasisWert.
 */
using System;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.Risiken.data
{
    public class RisikoRelevanzService : IRisikoRelevanz
    {
        private RisikoRelevanz m_relevanz;

        public RisikoRelevanzService(IDocument doc, RisikoRelevanz relevanz, IRisikoRelevanzSkala scala, bool throwOnError = true)
        {
            // In case relevanz is null or relevanz.werterror == true we populate it with a default value
            if (relevanz == null || relevanz.werterror())
            {
                var tuple = DefaultBasisWert(doc);
                Error = tuple.errorCode;
                // With throwOnError false the derived value is stored silently; on any failure it
                // is 0, and Error says why.
                if (!throwOnError)
                {
                    BasisWert = tuple.basisWert;
                }
                else
                {
                    var trans = Central.Instance.Translator();

                    string message = null;
                    // Every failure code leads to the same translated alert; only OKDefault stores
                    // the derived value, so on failure BasisWert stays 0.
                    switch (tuple.errorCode)
                    {
                        case IRisikoRelevanz.ErrorCode.OKDefault:
                            BasisWert = tuple.basisWert;
                            break;
                        case IRisikoRelevanz.ErrorCode.KeineBranche:
                            message = trans["Relevanz.ÜberprüfungRelevanzNichtMoglich"];
                            break;
                        case IRisikoRelevanz.ErrorCode.KeineEBITMarge:
                            message = trans["Relevanz.ÜberprüfungRelevanzNichtMoglich"];
                            break;
                        case IRisikoRelevanz.ErrorCode.KeinUmsatz:
                            message = trans["Relevanz.ÜberprüfungRelevanzNichtMoglich"];
                            break;
                        default:
                            message = trans["Relevanz.ÜberprüfungRelevanzNichtMoglich"];
                            break;
                    }
                    if (!string.IsNullOrEmpty(message))
                        Central.Instance.Console().Prompt(message, ConsoleCategory.Alert);
                }
            }
            else
            {
                // A usable stored value takes precedence and is marked OKManual.
                BasisWert = relevanz.wert;
                Error = IRisikoRelevanz.ErrorCode.OKManual;
            }

            // Needed for BasisGroesse
            m_relevanz = relevanz;
            Skala = scala;
        }

        public double BasisWert { get; }

        /// <summary>
        /// Null when no RisikoRelevanz was passed in.
        /// </summary>
        public string BasisGroesse => m_relevanz?.basis;

        public IRisikoRelevanzSkala Skala { get; }

        public IRisikoRelevanz.ErrorCode Error { get; }

        /// <summary>
        /// Checks run in order: industry data, its EBITMarge template, then revenue above zero; the
        /// first failing check returns 0 with its code. Example: umsatz 2,000,000 and EBITMarge
        /// 0.08 give 160,000.
        /// </summary>
        public static (double basisWert, IRisikoRelevanz.ErrorCode errorCode) DefaultBasisWert(IDocument doc)
        {
            // Branchenkennzahl to get EBITMarge
            var branch = doc.Get<Branchenkennzahl>(UP.Branchenkennzahl);
            if (branch == null)
                return (0, IRisikoRelevanz.ErrorCode.KeineBranche);

            if (!branch.Template.HasTemplate("EBITMarge"))
                return (0, IRisikoRelevanz.ErrorCode.KeineEBITMarge);

            // JA to get umsatz
            var ja = doc.Get<Jahresabschluesse>(JA.ISTJAHRESABSCHLUESSE);
            var umsatz = ja.letzter()["umsatz"];

            if (umsatz <= 0)
                return (0, IRisikoRelevanz.ErrorCode.KeinUmsatz);

            // calculate
            return (umsatz * branch["EBITMarge"], IRisikoRelevanz.ErrorCode.OKDefault);
        }

        /// <summary>
        /// Returns the first class 1 to 4 whose upper bound is at least wert, else 5. Example:
        /// BasisWert 100,000 and a class-1 upper percentage of 0.05 give a bound of 5,000, so wert
        /// 3,000 is class 1.
        /// </summary>
        public relevanz WertBerechnetToRelevanz(double wert)
        {
            for (int i = 1; i <= 4; i++)
            {
                if (wert <= RelevanzObergrenzeToWert(new relevanz(i)))
                    return new relevanz(i);
            }
            return new relevanz(5);
        }

        public double RelevanzObergrenzeToWert(relevanz relevanz) => Skala.RelevanzObergrenzeProzent(relevanz) * BasisWert;

        public double RelevanzUntergrenzeToWert(relevanz relevanz) => Skala.RelevanzUntergrenzeProzent(relevanz) * BasisWert;
    }
}
