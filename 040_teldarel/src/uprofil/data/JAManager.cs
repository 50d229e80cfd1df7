using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using teldarel.data;

namespace teldarel.uprofil.data
{
    /// <summary>
    /// All statements of a document (document member "TELDAREL.JAManager"): the actual years
    /// followed by the plan years; the statement parameters (JAParameter) belong to both series.
    /// </summary>
    public class JAManager : IJAManager
    {
        public const string MemberName = "TELDAREL.JAManager";
        readonly IReadonlyDoc m_doc;

        public JAManager(IReadonlyDoc doc) { m_doc = doc; }

        public object custom => m_doc;
        public JAParameter param => m_doc.Get(JA.JAPARAMETER);
        public Jahresabschluesse Ist => m_doc.Get(JA.ISTJAHRESABSCHLUESSE);
        public Jahresabschluesse Plan => m_doc.Get(JA.PLANJAHRESABSCHLUESSE);

        public IEnumerable<Jahresabschluss> AllPeriods => (Ist ?? Enumerable.Empty<Jahresabschluss>()).Concat(Plan ?? Enumerable.Empty<Jahresabschluss>());
        public Jahresabschluss[] ItemArray() => AllPeriods.ToArray();

        /// <summary>True when the closing dates ascend in steps of about one year (11 to 13 months).</summary>
        public bool CheckOrderAndDistance()
        {
            var p = ItemArray();
            for (int i = 1; i < p.Length; i++)
            {
                int months = (p[i].enddate.Year - p[i - 1].enddate.Year) * 12 + p[i].enddate.Month - p[i - 1].enddate.Month;
                if (months < 11 || months > 13) return false;
            }
            return true;
        }
    }

    /// <summary>
    /// Document members of the annual statements: actual and plan statements, statement and plan
    /// parameters (templates from the JA configuration) and the JAManager over both series.
    /// </summary>
    [Extension("JA", "Jahresabschlüsse")]
    public class JAExtension : Extension
    {
        public JAExtension()
        {
            m_DisplayName = "TELDAREL JA";
            AddSpecification(JA.JAPARAMETER.DefaultSpecification("JAParameter"));
            AddSpecification(JA.PLANPARAMETER.DefaultSpecification("PlanParameter"));
            AddSpecification(JA.ISTJAHRESABSCHLUESSE.DefaultSpecification("IstJahresabschluesse"));
            AddSpecification(JA.PLANJAHRESABSCHLUESSE.DefaultSpecification("PlanJahresabschluesse"));
            AddSpecification(new ComputedMemberSpecification<JAManager>(JAManager.MemberName, doc => new JAManager(doc), false));
        }

        public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
        {
            var t = GlobalTemplates.Templates;
            if (m.MemberName == JA.JAPARAMETER.Name) return t.parametertemplate.CreateProvider(true);
            if (m.MemberName == JA.PLANPARAMETER.Name) return new PlanParameter();
            if (m.MemberName == JA.ISTJAHRESABSCHLUESSE.Name) return NewSeries(t.isttemplate, doc, 0);
            if (m.MemberName == JA.PLANJAHRESABSCHLUESSE.Name) return NewSeries(t.plantemplate, doc, 1, doc[JA.ISTJAHRESABSCHLUESSE.Name] as Jahresabschluesse);
            return null;
        }

        /// <summary>A new document has one actual year (last year) and one plan year (this year): the program never lets the last year of a series go (JA.DontDelete) and reads the last one.</summary>
        static Jahresabschluesse NewSeries(ProviderTemplate template, IWritableDocument doc, int years, Jahresabschluesse ist = null)
        {
            var list = new Jahresabschluesse(template, doc, null) { Ist = ist };
            var ja = list.CreateJahresabschluss();
            ja.AddYears(years);
            list.Add(ja);
            return list;
        }

        /// <summary>Loaded statements and parameters get their templates (the saved values are read then) and the document as owner.</summary>
        public override void AfterLoadData(DocExtension de)
        {
            base.AfterLoadData(de);
            var t = GlobalTemplates.Templates;
            if (de[JA.JAPARAMETER.Name] is JAParameter p && p.Template == null) p.Template = t.parametertemplate;
            Attach(de[JA.ISTJAHRESABSCHLUESSE.Name] as Jahresabschluesse, t.isttemplate, de.document);
            Attach(de[JA.PLANJAHRESABSCHLUESSE.Name] as Jahresabschluesse, t.plantemplate, de.document);
            if (de[JA.PLANJAHRESABSCHLUESSE.Name] is Jahresabschluesse plan) plan.Ist = de[JA.ISTJAHRESABSCHLUESSE.Name] as Jahresabschluesse;
        }

        static void Attach(Jahresabschluesse list, ProviderTemplate template, IDocument doc)
        {
            if (list == null) return;
            list.custom = doc;
            list.Template = template;
        }
    }

    /// <summary>Sensitivities of a statement of a document, with the document's plan parameters.</summary>
    public class SensitivityService
    {
        readonly IReadonlyDoc m_doc;
        public SensitivityService(IReadonlyDoc doc) { m_doc = doc; }

        public ISensitivities Analyze(Jahresabschluss year) => new SensitivitaetsAnalyse(year, m_doc.Get(JA.PLANPARAMETER), null, null);
    }
}

namespace Evdavik.Services
{
    using Evdavik.Documents;

    public static partial class _AggrServicesExtension
    {
        /// <summary>The document's JAManager (all statements), null when the document has none.</summary>
        public static teldarel.data.IJAManager JAManager(this IReadonlyDoc doc)
        {
            IDType<DocMbr> id = teldarel.uprofil.data.JAManager.MemberName;
            return doc.Member.ContainsKey(id) ? doc.Get<teldarel.uprofil.data.JAManager>(id) : null;
        }
    }
}
