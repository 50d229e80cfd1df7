/*
 * Two formula functions that the template engine can call to get the maximum credit amount of a
 * statement, one from earnings and one from asset security. Each evaluation fetches the
 * Kreditrahmen of the current document from Central rather than from the provider it receives,
 * casts the provider to Jahresabschluss and floors the weighted sum at zero. Their dependency
 * lists name the statement positions that the matching Kreditrahmen method reads.
 */
using System;
using teldarel.data;

using Evdavik;
using Evdavik.Algebra;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Services;

namespace teldarel.KRahmen
{
    public class MaxKreditrahmenVerschuldungFunction : InitializedExternalFunction, IComplexPropertyCreator
    {
        protected bool m_initialized;
        protected ProviderTemplate m_template;

        public MaxKreditrahmenVerschuldungFunction()
        {
        }

        double InitializedExternalFunction.ExternalFunction(PropertyProvider j)
        {
            var r = Central.Instance.CurrentDocumentInformation().Document;
            // A document without the member throws NotSupportedException, and a provider that is
            // not a Jahresabschluss throws InvalidCastException. A weighted sum of -20000 is
            // returned as 0.
            return Math.Max((r.Get(KR.Kreditrahmen) ?? throw new NotSupportedException("Kreditrahmen nicht definiert")).Verschuldung((Jahresabschluss)j), 0);
        }

        void InitializedExternalFunction.Initialize(ProviderTemplate t)
        {
            m_initialized = true;
            m_template = t;
        }

        /// <summary>
        /// The clone is a new instance that has not seen Initialize, so its template and flag start
        /// unset.
        /// </summary>
        InitializedExternalFunction InitializedExternalFunction.Clone()
        {
            return new MaxKreditrahmenVerschuldungFunction();
        }

        public bool IsIndependent
        {
            get
            {
                // Reported as dependent and, in IsConst, as variable, so the result is not treated
                // as a constant.
                return false;
            }
        }

        /// <summary>
        /// These names must match the keys read in Kreditrahmen.Verschuldung; fremdkapital is
        /// absent because only the Rest variants subtract it.
        /// </summary>
        private static Dependency[] m_dependencies = new Dependency[]
        {
            new Dependency("EBIT"),
            new Dependency("freecashflow"),
            new Dependency("Jahresueberschuss")
        };

        public Dependency[] DependsFrom()
        {
            return m_dependencies;
        }

        public PropertyValueTemplate.ConstResult IsConst()
        {
            return PropertyValueTemplate.ConstResult.Variable;
        }

        public IComplexPropertySource CreateProperty(object custom)
        {
            // Creating a complex property is not supported and always throws.
            throw new NotSupportedException();
        }

    }

    public class MaxKreditrahmenSicherheitFunction : InitializedExternalFunction, IComplexPropertyCreator
    {
        protected bool m_initialized;
        protected ProviderTemplate m_template;

        public MaxKreditrahmenSicherheitFunction()
        {
        }

        double InitializedExternalFunction.ExternalFunction(PropertyProvider j)
        {
            var r = Central.Instance.CurrentDocumentInformation().Document;
            return Math.Max((r.Get(KR.Kreditrahmen) ?? throw new NotSupportedException("Kreditrahmen nicht definiert")).Sicherheit((Jahresabschluss)j),0);
        }

        void InitializedExternalFunction.Initialize(ProviderTemplate t)
        {
            m_initialized = true;
            m_template = t;
        }

        InitializedExternalFunction InitializedExternalFunction.Clone()
        {
            return new MaxKreditrahmenSicherheitFunction();
        }

        public bool IsIndependent
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Mirrors the eight positions summed in Kreditrahmen.Sicherheit, in the same order.
        /// </summary>
        private static Dependency[] m_dependencies = new Dependency[]
        {
            new Dependency("mobileSA"),   //mobile Sachanlagen
            new Dependency("immobileSA"), //immobile Sachanlagen
            new Dependency("andereAnlagen"),
            new Dependency("geleisteteAnzahlungenSA"), //geleistete Anzahlungen des Anlagevermögens
            new Dependency("forderungen"), //Forderungen
            new Dependency("vorratsvermoegen"), //Vorratsvermoegen
            new Dependency("wertpapiereUV"), //Wertpapiere UV
            new Dependency("liquideMittel") //flüssige Mittel
        };

        public Dependency[] DependsFrom()
        {
            return m_dependencies;
        }

        public PropertyValueTemplate.ConstResult IsConst()
        {
            return PropertyValueTemplate.ConstResult.Variable;
        }

        public IComplexPropertySource CreateProperty(object custom)
        {
            throw new NotSupportedException();
        }
    }
}
