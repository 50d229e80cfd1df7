// using Jitter.Dynamics.Setup;
using static teldarel.data.JAConfig;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Navigators.Documents;
using Evdavik.Services;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
// using Evdavik.TimeSeries.ForecastPackage;
using System;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Risikofaktor
{
	public class RFConfiguration
	{
		public int RFJahre { get; set; } = 5;
		[System.Obsolete("not per document, using static currentDocument")]
		// Before any document is open (an extension's OnLoad) the system-defined currencies.
		public string[] waehrungen { get => (NavBase.Program.CurrentDocumentInformation?.Document is Evdavik.Documents.IReadonlyDoc doc ? new RFDefinitions(doc) : TSSetup.SysDefinitions).currencies().Select(x => x.ID).ToArray(); }
		public string Planszenario { get; set; } = "Szenario 1";
		public LiMiZinsertragJARelation LiMiZinsertrag { get; set; }
		public int MixAlternatives { get; set; } = 5;
		public bool MitRFPlanung { get; set; }
		public bool AssumeConstantFaktorBeforeYear0 { get; set; }
		public RFDef localcurrency { get; set; }
		public RFList definitions { get; set; }
	}

	public static class RFSetup
	{
		/// <summary>
		/// Each read repeats the catalog lookup, and nothing is cached here.
		/// </summary>
		public static RFConfiguration Configuration
		{
			// This throws when the NORLEBEX.RF catalog entry is absent. Use IsLoaded to test for
			// it first.
			get => _CentralServices.Catalog(Central.Instance).Get<RFConfiguration>(mykatalog) ?? throw new InvalidOperationException("NORLEBEX.RF not included");
		}

		/// <summary>
		/// The key under which Configuration and IsLoaded find the settings in the catalog.
		/// </summary>
		public readonly static Key<Cat, RFConfiguration> mykatalog = new Key<Cat, RFConfiguration>("NORLEBEX.RF");

		[ExternalSwitch("Y-Processes", EnumClass = "RFYProcess")]
		public static string[] YProcesses;

		[ExternalSwitch("X-Processes", EnumClass = "RFXProcess")]
		public static string[] XProcesses;

		[ExternalSwitch("Eps-Processes", EnumClass = "RFEpsProcess")]
		public static string[] EpsProcesses;

		[XmlIgnore]
		[Obsolete]
		public static RFDefinitions CurrentDefinitions => new RFDefinitions((Evdavik.Documents.IReadonlyDoc)NavBase.Program.CurrentDocumentInformation?.Document);

		public static bool IsLoaded
		{
			// Uses the same lookup as Configuration but returns false instead of throwing.
			get => _CentralServices.Catalog(Central.Instance).Get<RFConfiguration>(mykatalog) != null;
		}
	}
}
