using System.Xml.Serialization;
using Evdavik.Documents;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>Document members that hold simulation results and the run parameters stored with them.</summary>
	public static class SimResult
	{
		/// <summary>the findings of the last simulation run</summary>
		public static readonly DocMbr<Findings> Findings = "TELDAREL.SIM";
		/// <summary>abort condition and intertemporal parameters of the simulation</summary>
		public static readonly DocMbr<ACParam> AC = "TELDAREL.AC";
		/// <summary>the correlations to measure (037 CorrelationPage)</summary>
		public static readonly DocMbr<norlebex.Risiken.CorrelationRequest> Correlation = "TELDAREL.CORR";
	}

	/// <summary>
	/// Abort condition (name of the result whose likeliness counts as abort), the interval of the
	/// capital check and the intertemporal (autoregressive) parameters read from older files.
	/// </summary>
	public class ACParam
	{
		public string AbortCondition { get; set; }
		public int KapInterval { get; set; } = 1;

		public double? InnerUmsatz { get; set; }
		public double? InnerMaterial { get; set; }
		public double? InnerPersonal { get; set; }
		public double? InnerSonstiges { get; set; }

		[XmlIgnore]
		public bool IsAbortEmpty => string.IsNullOrEmpty(AbortCondition);

		/// <summary>true when no intertemporal parameter is set</summary>
		[XmlIgnore]
		public bool IsEmpty => InnerUmsatz == null && InnerMaterial == null && InnerPersonal == null && InnerSonstiges == null;

		/// <summary>Removes the intertemporal parameters (once they are taken over by the plan parameters).</summary>
		public void Clear() => InnerUmsatz = InnerMaterial = InnerPersonal = InnerSonstiges = null;
	}
}

namespace Evdavik.Services
{
	public static partial class _AggrServicesExtension
	{
		public static Evdavik.Sim.Findings Findings(this IReadonlyDoc doc) => doc.Get(Evdavik.Aggr.SimResult.Findings);
		public static Evdavik.Aggr.ACParam ACParam(this IReadonlyDoc doc) => doc.Get(Evdavik.Aggr.SimResult.AC);
	}
}
