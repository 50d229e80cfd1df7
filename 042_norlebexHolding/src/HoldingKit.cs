/*
 * Builds the risk set for a comparison simulation. RFMixGroup collects named members that each
 * point at a target risk reference with selectable options. The simulator component fills one
 * warehouse from the context's main document, then adds risks from one document per alternative.
 * Each added risk is tagged with a predicate that accepts only its own alternative index.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using norlebex.Risiken;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Algebra;
using Evdavik.Algebra.Optimization;
// using Evdavik.Archiv;
// using Evdavik.Archiv.Extension;
using static Evdavik.Central;
// using Evdavik.Chart;
using Evdavik.Controls;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Framework;
using Evdavik.Fluctuation;
// using Evdavik.Jitter;
// using Evdavik.Logging;
// using Evdavik.Misc;
using Evdavik.Sim;
// using Evdavik.SimBody;
// using Evdavik.SimFoundation;
using teldarel.data;
// using norlebex.uprofil.data;
using Evdavik.Services;

namespace norlebex.Holding {
	public class RFMixGroup {
		public string	groupname;
		List<RFMixGroupMember>	m_Members;

		public RFMixGroup( string name ) {
			this.groupname	= name;
			this.m_Members	= new List<RFMixGroupMember>();
		}

		public RFMixGroup( string name, RFMixGroupMember[] members ) {
			this.groupname	= name;
			this.m_Members	= new List<RFMixGroupMember>();
			this.m_Members.AddRange( members );
		}

		public void Add( RFMixGroupMember member ) {
			m_Members.Add( member );
		}

		/// <summary>
		/// ToArray returns a new array, so changing the returned array does not change the group's
		/// member list.
		/// </summary>
		public RFMixGroupMember[] members { get { return m_Members.ToArray(); } }
	}

	/// <summary>
	/// taucht in Liste der zu vergleichenden Risiken separat auf
	/// </summary>
	public class RFMixGroupMember {
		public RFRef	target;
		public bool		userdefined;
		public string	label;
		public RFRef[]	options;	// Überklasse, die im UI getätigt wird
	}

	public class RisikoSimulatorComponent : norlebex.Risiken.RisikoSimulatorComponent {
		public RisikoSimulatorComponent() : base( true, new RiskConverterMitWirkung( Central.Instance ) ) {}

		AlternativeSelector[]	asd;

		/// <summary>
		/// Holds one alternative index; its IsValid method is handed out as a delegate, so a risk
		/// answers true only when asked about that index.
		/// </summary>
		class AlternativeSelector {
			private readonly int alternative;

			public AlternativeSelector( int alternative ) {
				this.alternative	= alternative;
			}

			public bool IsValid( int alternative ) {
				return this.alternative == alternative;
			}
		}

		protected RisikoDocument[]	affiliates;

		protected override RisikoDocument docs( int Alternative ) { return affiliates[Alternative]; }

		protected override RisikoDocument RisikoDocument( SimSetup setup, int alternative ) {
			// The document for an alternative is read from the context under "doc" plus the index,
			// e.g. alternative 2 reads "doc2".
			RisikoDocument doc	= new RisikoDocument( setup.Context[ "doc" + alternative.ToString() ] as IDocument );

			var	praemien		= setup.Context.Get<List<double>>( RI.CtxPraemien );
			// The premium list in the context replaces the document's own premiums only when one
			// is present.
			if ( praemien != null ) {
				doc.praemien	= praemien;
			}

			return doc;
		}

		public override void	CreateComponent( SimSetup setup ) {
			this.asd = new RisikoSimulatorComponent.AlternativeSelector[setup.MaxAlternatives];
			this.affiliates	= new RisikoDocument[setup.MaxAlternatives];
			var	RII	= setup.Context.Get<IDocument>( Ctx.Document ).Risikoinventar();
			// The warehouse starts with the main document's inventory risks that carry damages;
			// each alternative's warehouse is merged into it below.
			base.RiskWarehouse	= new RiskWarehouse( RII.RiskMitSchaden(), m_converter );
			// The loop stops before MaxAlternatives - 1; with MaxAlternatives 3 it fills indices 0
			// and 1.
			for ( int alternative = 0; alternative < setup.MaxAlternatives - 1; alternative++ ) {
				asd[alternative] = new AlternativeSelector( alternative );
				affiliates[alternative]	= RisikoDocument( setup, alternative );
				var	wh	= new RiskWarehouse( affiliates[alternative].Initialize( m_converter ), m_converter );
				foreach( var risiko in wh.Risiken ) {
					risiko.Common.ValidForAlternative	= asd[alternative].IsValid;
				}
				base.RiskWarehouse.Add( wh );

				// Foreign-currency risks get the same alternative predicate before they join the
				// shared warehouse.
				if ( m_MitFremdwaehrung ) {
					var FWrisiken = affiliates[alternative].Fremdwaehrung();
					foreach( var risiko in FWrisiken ) {
						risiko.Common.ValidForAlternative	= asd[alternative].IsValid;
					}
					base.RiskWarehouse.AddRange( FWrisiken );
				}
			}
		}
	}
}
