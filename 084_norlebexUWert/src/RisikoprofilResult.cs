/*
 * Registers one result per alternative, under the name given to the constructor, and fills it from
 * an IValueSource. During staged initialization it takes the drop zone and adds a numeric
 * observation with reversed level. It adds the capacity flag when the setup keeps all data.
 * CreateStagedAction builds a RegularAction for the same result name. That action must look up its
 * pusher in Initialize before any Action call.
 */
using System;
using Evdavik.Aggr;
using Evdavik.DropZone;
// using Evdavik.DropZone.DropVector;
using Evdavik.Sim;
using Evdavik.Properties;
using SimOptions = Evdavik.DropZone.SimOptions;

namespace norlebex.UWert
{
	public class RisikoprofilResult : Effect
	{
		protected DropZone m_dropzone;
		protected IValueSource<Double> m_source;
		protected String m_ResultName;

		public RisikoprofilResult(IValueSource<Double> source,String ResultName)
		{
			Name = "RisikoprofilResult";
			Rank = 800;
			m_ResultName = ResultName;
			m_source = source;
		}

		public override void Claim(EffectedPositions ep)
		{
			base.Claim(ep);
			ep.Add(Positionen.betriebsnotwendigesVermoegenCE, op.writes);
			ep.Add(Positionen.eigenkapitalquote, op.writes);
		}

		public override void Initialize(Initializer ini)
		{
			if (ini.action == IniAction.Staged)
			{
				// One instance holds one drop zone, so staging it again throws.
				if (m_dropzone != null) throw new InvalidOperationException("Effect RisikoprofilResult cannot be shared among alternative");
				m_dropzone = ini.DropZone;
				Boolean Full = ini.SimContext.Get(Ctx.Setup).Options.HasFlag(SimOptions.KeepAll);
				ResultType type = ResultType.Metric | ResultType.Henge | ResultType.Alternative;
				if (Full) type |= ResultType.Capacity;
				ResultTechnique rt = new ResultTechnique(m_ResultName, new ResultField(new ResultName(m_ResultName, -1, ini.alt), ResultType.Repository | ResultType.Numeric | type), new Competence(-1, ini.alt));
				rt.Field.ReverseNiveau = true;
				m_dropzone.AddObservation(rt);
			}
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			return new RegularAction(m_source, new ResultName(m_ResultName, -1, param.alternative));
		}

		public class RegularAction : IAction
		{
			DropVector.Pusher<Double> pusher;
			readonly IValueSource<Double> m_source;
			readonly IResultName m_name;

			public RegularAction(IValueSource<Double> source,IResultName name)
			{
				m_source = source;
				m_name = name;
			}

			ICompetence IAction.Competence { get { return Evdavik.Sim.Competence.Any; } }

			void IAction.Action(ActionParameter param)
			{
				pusher.SetRegular(m_source.GetValue(param));
			}

			void IAction.Initialize(ActionParameter param)
			{
				m_source.Initialize(param);
				// The pusher is set once; a second Initialize, or a drop vector with no entry for
				// the name, throws.
				if (pusher != null) throw new InvalidOperationException();
				pusher = param.DropVector[m_name];
				if (pusher == null) throw new InvalidOperationException();
			}
		}
	}
}
