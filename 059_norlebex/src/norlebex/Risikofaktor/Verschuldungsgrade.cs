/*
 * Computes interest income on liquid funds as (rate + addition) × (liquid funds − min(0, bank
 * liabilities)). For each thread, LiMiZinsertrag picks the action from zinssatz2: empty means no
 * addition, a number means a constant addition, and a factor name means that factor is added. The
 * position names come from a LiMiZinsertragJARelation, which can be read from XML.
 */
using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Infrastructure;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Matrix;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;


namespace norlebex.Risikofaktor
{
	public class LiMiZinsertragActionConstAdd : LiMiZinsertragAction
	{
		readonly double m_add;

		public LiMiZinsertragActionConstAdd(int thread, LiMiZinsertragJARelation relation,
			Evdavik.TimeSeries.IRisikofaktor zinssatz,
			double add) : base(thread, relation, zinssatz)
		{
			m_add = add;
		}

		public override void Action(Evdavik.Sim.ActionParameter param)
		{
			// Example: with a rate of 0.02, m_add of 0.01, lqMittel of 100 and vBanken of −20, the
			// result is 0.03 × (100 + 20) = 3.6. With vBanken of 50, min gives 0, so the result is
			// 0.03 × 100 = 3.
			param.simperiod[i_zinsertrag] = (m_zinssatz[param.Period] + m_add) * (param.simperiod[i_lqMittel] - Math.Min(0.0, param.simperiod[i_vBanken]));
		}
	}

	public class LiMiZinsertragActionAddRF : LiMiZinsertragAction
	{
		readonly Evdavik.TimeSeries.IRisikofaktor m_add;

		public LiMiZinsertragActionAddRF(int thread, LiMiZinsertragJARelation relation,
			Evdavik.TimeSeries.IRisikofaktor zinssatz,
			Evdavik.TimeSeries.IRisikofaktor add) : base(thread, relation, zinssatz)
		{
			m_add = add;
		}

		public override void Action(Evdavik.Sim.ActionParameter param)
		{
			// The same formula as the constant variant, except that the addition is read from a
			// second factor in the same period.
			param.simperiod[i_zinsertrag] = (m_zinssatz[param.Period] + m_add[param.Period]) * (param.simperiod[i_lqMittel] - Math.Min(0.0, param.simperiod[i_vBanken]));
		}
	}


	public class LiMiZinsertrag : NormalizerComponent 
	{
		protected IThreadedFaktoreninventar m_faktoren;
		protected LiMiZinsertragJARelation m_relation;

		public LiMiZinsertrag(IThreadedFaktoreninventar rf, LiMiZinsertragJARelation relation)
		{
			m_faktoren = rf;
			m_relation = relation;

			// A null relation or a null factor inventory throws ArgumentNullException.
			if (m_relation == null) throw new ArgumentNullException();
			if (m_faktoren == null) throw new ArgumentNullException();
		}

		public override Evdavik.Sim.IAction CreateAction(Evdavik.Sim.ActionCreateParam param)
		{
			// zinssatz2 is trimmed, so a value that is only whitespace counts as empty and gets
			// the plain action.
			var zinssatz2 = m_relation.zinssatz2?.Trim();
			if (!string.IsNullOrEmpty(zinssatz2))
			{
				// Parsing uses the invariant culture, so "0.005" reads as a number whatever the
				// machine's locale. The numeric check comes first, so it wins over a factor that
				// has the same text as its name.
				if (double.TryParse(zinssatz2, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out double off))
				{
					return new LiMiZinsertragActionConstAdd(param.thread, m_relation, m_faktoren[param.thread][m_relation.zinssatz], off);
				}

				if (m_faktoren[param.thread].ContainsKey(zinssatz2))
				{
					return new LiMiZinsertragActionAddRF(param.thread, m_relation, m_faktoren[param.thread][m_relation.zinssatz], m_faktoren[param.thread][zinssatz2]);
				}

				// Text that is neither a number nor a factor known in this thread's inventory
				// stops action creation.
				throw new InvalidOperationException("unknown configuration of zinsertrag2 = '" + zinssatz2 + "'");
			}

			// Looks up the main rate in the inventory of the requesting thread; an unknown
			// zinssatz makes the inventory indexer throw.
			return new LiMiZinsertragAction(param.thread, m_relation, m_faktoren[param.thread][m_relation.zinssatz]);
		}

		public override void Claim(Evdavik.Properties.EffectedPositions ep)
		{
			// Declares a write to zinsertrag and reads of the liquid-funds and liabilities
			// positions named by the relation.
			ep.Add(m_relation.zinsertrag, Evdavik.Properties.op.write, 3);
			ep.Add(m_relation.Limi, Evdavik.Properties.op.read, ushort.MaxValue);
			ep.Add(m_relation.verbindlichkeiten, Evdavik.Properties.op.read, ushort.MaxValue);
		}

		public override void Dump(IndentedTextWriter writer)
		{
			// Writes the formula with the relation's position names filled in.
			writer.WriteLine("simjahr({0}) = m_faktoren.CKurs({1}) * simjahr(lqMittel) - Math.Min(0, simjahr(i_vBanken)))", m_relation.zinsertrag, m_relation.zinssatz);
		}
	}


	/// <summary>
	/// Limi and verbindlichkeiten have defaults, so they keep these values when a relation leaves
	/// them unset.
	/// </summary>
	[XmlType("LiMiZinsertrag")]
	public class LiMiZinsertragJARelation
	{
		public string zinssatz { get; set; }

		public string zinssatz2 { get; set; }

		public string zinsertrag { get; set; }

		public string Limi { get; set; } = "liquideMittelGesamt";

		public string verbindlichkeiten { get; set; } = "verbindlichkeitenBanken";
	}


}
