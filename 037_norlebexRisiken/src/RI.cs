using System.Collections.Generic;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>Document and simulation-context keys of the risk module.</summary>
    public static class RI
    {
        public static readonly DocMbr<Risikoinventar> Risikoinventar = "TELDAREL.RI";
        public static readonly DocMbr<RisikoRelevanz> Risikorelevanz = "TELDAREL.RISIKORELEVANZ";
        /// <summary>The relevance scale of the four-class assessment (RisikoBewertung4).</summary>
        public static readonly DocMbr<RisikoRelevanz> Risikorelevanz4 = "TELDAREL.RISIKORELEVANZ4";
        public static readonly DocMbr<Versicherungen> Versicherungen = "TELDAREL.VERSICHERUNGEN";
        public static readonly DocMbr<RisikoKostenKalkulator> RisikoKostenKalkulator = "NORLEBEX.RKK";
        public static readonly DocMbr<int> Expert = "TELDAREL.Expert";
        /// <summary>Insurance premiums per period, set by the risk simulator for later frames.</summary>
        public static readonly Evdavik.Sim.SimContextMember<List<double>> CtxPraemien = "RI.Praemien";
    }

    /// <summary>
    /// The risk module: documents with it carry the risk inventory, the relevance scales and the
    /// insurances; all are created empty when a document lacks them.
    /// </summary>
    [Extension("RI", "Risikoinventar")]
    public class RisikoExtension : Extension
    {
        public RisikoExtension()
        {
            AddSpecification(new MemberSpecification((string)RI.Risikoinventar, typeof(Risikoinventar), "Risikoinventar") { AutoCreate = true });
            AddSpecification(new MemberSpecification((string)RI.Risikorelevanz, typeof(RisikoRelevanz), "Risikorelevanz") { AutoCreate = true });
            AddSpecification(new MemberSpecification((string)RI.Risikorelevanz4, typeof(RisikoRelevanz), "Risikorelevanz4") { AutoCreate = true });
            AddSpecification(new MemberSpecification((string)RI.Versicherungen, typeof(Versicherungen), "Versicherungen") { AutoCreate = true });
            m_DisplayName = "Risikoinventar";
        }
    }
}
