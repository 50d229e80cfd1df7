/*
 * Registers a document member holding a credit-line parameter set and supplies the formulas that
 * turn a financial statement into two maximum credit amounts. KRExtension declares the member
 * under KR.Kreditrahmen, installs factories for the two template functions, and builds a new
 * Kreditrahmen from the central catalog when a document needs one. Kreditrahmen multiplies
 * statement positions by its inherited weight fields: balance-sheet assets for the security-based
 * amount, earnings figures for the debt-based amount.
 */
using System;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using Evdavik.Aggr;
using teldarel.data;
using Evdavik.Services;
using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.Algebra;

namespace teldarel.KRahmen
{
	/// <summary> Member labels supported by this extension </summary>
	public static class KR
    {

        /// <summary> Kreditrahmenparameter </summary>
        public static readonly DocMbr<Kreditrahmen> Kreditrahmen = "TELDAREL.Kreditrahmen";

    }

    [ExtensionAttribute("KRahmen", "Kreditrahmen-Rechner")]
	public class KRExtension : Extension
	{
		/// <summary> Standard constructor </summary>
		public KRExtension()
		{
			// The member name and element type come from the same DocMbr label that the nodes, the
			// report and the template functions use to read the parameters back.
			AddSpecification(new MemberSpecification(KR.Kreditrahmen.Name, KR.Kreditrahmen.ElementType, "Kreditrahmen"));

			m_DisplayName = "Kreditrahmen-Rechner";

            // Each call of a factory yields a fresh function instance.
            TemplateLoader.CreateMaxKreditrahmenSicherheit = () => { return new MaxKreditrahmenSicherheitFunction(); };
            TemplateLoader.CreateMaxKreditrahmenVerschuldung = () => { return new MaxKreditrahmenVerschuldungFunction(); };
        }

 		/// <summary> Create the parameters list according to the specification </summary>
		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			Kreditrahmen r = new Kreditrahmen();

            // The KreditrahmenKatalog held by the central risk categories is passed as the source
            // and the new object as the target.
            Jahresabschluesse.CopyWhatPossible(_RIServicesExtension.RisikoKategorien(_CentralServices.Catalog(Central.Instance)).KreditrahmenKatalog, r);

            return r;
		}

    }

    public class Kreditrahmen : KreditrahmenKatalog
    {
        /// <summary>
        /// Weighted sum with no clamping; for example mobileSA 100000 at weight 0.5 plus
        /// forderungen 200000 at 0.6 gives 170000.
        /// </summary>
        public double Sicherheit(Jahresabschluss j)
        {
            return (j["mobileSA"] * mobileSA)
                + (j["immobileSA"] * immobileSA)
                + (j["andereAnlagen"] * andereAnlagen)
                + (j["geleisteteAnzahlungenSA"] * geleisteteAnzahlungenSA)
                + (j["forderungen"] * forderungen)
                + (j["vorratsvermoegen"] * vorratsvermoegen)
                + (j["wertpapiereUV"] * wertpapiereuv)
                + (j["liquideMittel"] * liquidemittel);
        }

        /// <summary>
        /// Same sum less fremdkapital, floored at zero: 170000 against fremdkapital 200000 gives
        /// max(0, -30000) = 0.
        /// </summary>
        public double SicherheitRest(Jahresabschluss j)
        {
            return Math.Max(0, (j["mobileSA"] * mobileSA)
                + (j["immobileSA"] * immobileSA)
                + (j["andereAnlagen"] * andereAnlagen)
                + (j["geleisteteAnzahlungenSA"] * geleisteteAnzahlungenSA)
                + (j["forderungen"] * forderungen)
                + (j["vorratsvermoegen"] * vorratsvermoegen)
                + (j["wertpapiereUV"] * wertpapiereuv)
                + (j["liquideMittel"] * liquidemittel)
                - j["fremdkapital"]);
        }

        public double Verschuldung(Jahresabschluss j)
        {
            return (j["EBIT"] * EBIT)
                + (j["freecashflow"] * FCF)
                + (j["Jahresueberschuss"] * gewinn);
        }

        public double VerschuldungRest(Jahresabschluss j)
        {
            return Math.Max(0, (j["EBIT"] * EBIT)
                + (j["freecashflow"] * FCF)
                + (j["Jahresueberschuss"] * gewinn)
                - j["fremdkapital"]);
        }
    }

}
