/*
 * Contract for relevance scaling: base size and value, how the value was obtained, and conversions
 * between classes and monetary bounds.
 */
using System;

namespace teldarel.data
{
    public interface IRisikoRelevanz
    {
        string BasisGroesse { get; }

        double BasisWert { get; }

        IRisikoRelevanz.ErrorCode Error { get; }

        relevanz WertBerechnetToRelevanz(double wert);

        IRisikoRelevanzSkala Skala { get; }

        double RelevanzObergrenzeToWert(relevanz relevanz);

        double RelevanzUntergrenzeToWert(relevanz relevanz);

        [Flags]
        public enum ErrorCode
        {
            /// <summary>
            /// RisikoRelevanzService uses the two OK codes for derived or manual values, the rest
            /// when derivation fails.
            /// </summary>
            OKDefault = 0,
            OKManual = 1,
            KeineBranche = 2,
            KeineEBITMarge = 3,
            KeinUmsatz = 4
        }
    }
}
