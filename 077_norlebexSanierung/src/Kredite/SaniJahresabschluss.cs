// using norlebex.Destiny.Evdavik.Expressions;
using norlebex.Risikofaktor;
using norlebex.UWert;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.DropZone;
// using Evdavik.FluctSpaces.Aggr;
using Evdavik.Matrix;
using Evdavik.Sim;
// using Evdavik.Sim.Data;
using static Evdavik.Sim.Effect;
using System;

namespace norlebex.Sanierung.Kredite
{
	using Likeliness = Evdavik.Sim.Likeliness;
	/// <summary>
	/// Runs the annual closing for two alternatives: index 0 without restructuring, index 1 with
	/// it. AdditionalFindings reads the default flags for every simulation loop, counts
	/// first-default periods, refinancing chances and value changes, and then writes them as
	/// likelinesses and results.
	/// </summary>
	public class SaniJahresabschluss : ACJahresabschluss
	{
		/// <summary>
		/// Passed into every DispowertAbsolute built in AdditionalFindings.
		/// </summary>
		protected readonly norlebex.KreditSpiegel.DiskontParam DiskontParam;
		/// <summary>
		/// Holds the initializer returned by SimInit. AdditionalFindings reads the drop zone from
		/// it, so SimInit must have run first.
		/// </summary>
		private Initializer m_ini;

		/// <summary>
		/// Supplies the abort condition, WACC, growth rate, risk quantities, value-change rules and
		/// restructuring parameters that AdditionalFindings uses.
		/// </summary>
		protected readonly SaniSecondRun SecondRun;

		public SaniJahresabschluss(SimSetup setup,
			SaniSecondRun SecondRun, norlebex.KreditSpiegel.DiskontParam DiskontParam)
			: base(setup)
		{
			// Both arguments are required, and a null for either throws before any field is
			// assigned.
			if (SecondRun == null)
				throw new ArgumentNullException();
			if (DiskontParam == null)
				throw new ArgumentNullException();
			this.SecondRun = SecondRun;
			this.DiskontParam = DiskontParam;
		}

		public override void AdditionalFindings(Findings findings)
		{
			// The base findings are added first, so the PD2 and abort-condition likelinesses read
			// further down can already exist.
			base.AdditionalFindings(findings);

			// An abort condition of "never" (or none set) means no run defaults: PD2 is seeded with zero and
			// every Ausfall flag is held constant false instead of being driven per loop.
			bool never = string.IsNullOrEmpty(SecondRun.m_abortcondition) || string.Equals(SecondRun.m_abortcondition, "never", StringComparison.OrdinalIgnoreCase);

			if (never)
			{
				for (int p = 0; p < findings.MaxPeriods; ++p)
					for (int al = 0; al < 2; ++al)
						findings.AddLikeliness(new Likeliness(new ResultName("PD2", p, al), 0.0));
			}

			// Each array has two rows, one per alternative, and one column per period. ps holds
			// the valuation parameters and Idx holds the WACC index that fills them.
			UWSaniParameter[][] ps = new UWSaniParameter[2][];
			WACCIndex[][] Idx = new WACCIndex[2][];
			ps[0] = new UWSaniParameter[findings.MaxPeriods];
			ps[1] = new UWSaniParameter[findings.MaxPeriods];
			Idx[0] = new WACCIndex[findings.MaxPeriods];
			Idx[1] = new WACCIndex[findings.MaxPeriods];

			var un = new Sanierungsunternehmenswert(SecondRun.m_wachstumsrate2);

			// Binds each alternative's risk quantities to that alternative's results.
			// MehrjahresRisikomenge is read per period below and needs this binding first.
			for (int al = 0; al < 2; al++)
				SecondRun.m_ekb[al].SetSim(new norlebex.UWert.SimResultAlternative(findings, al, null), findings.MaxPeriods);

			var kdoc = new KreditSpiegel.KreditDoc(Context.Get<IDocument>(Ctx.Document));

			// Every WACC index and every abort-condition item draws its per-loop values through
			// this one drift vector. The updater list gathers the values that are refreshed after
			// each Pull, while the constant list holds values set only once.
			BearVector drift = new BearVector();
			var updater = new System.Collections.Generic.List<ResultValue>();
			var constant = new System.Collections.Generic.List<ResultValue>();


			// The outer loop runs over periods so that both alternatives of period p-1 are
			// complete before period p calls UpdateWACC with them.
			for (int p = 0; p < findings.MaxPeriods; ++p)
				for (int al = 0; al < 2; al++)
				{
					WACCIndex[] iArr = Idx[al];
					var myps = ps[al];
					iArr[p] = new WACCIndex(m_dropzone, SecondRun.m_wacc, findings, p, al,
						drift, updater);

					if (never)
					{
						// With no abort condition, the Ausfall flag is filled once with false and
						// never redrawn.
						constant.Add(new ConstantValue<bool>(false, new CopyValue<bool>(iArr[p].Ausfall)));
					}
					else
					{
						// Otherwise the abort condition item for this period and alternative is
						// drawn through drift and copied into Ausfall on every loop.
						updater.Add(new ResultValue<bool>(drift.Add(m_dropzone.ConditionItem(new ResultName(SecondRun.m_abortcondition, p, al))),
							new CopyValue<bool>(iArr[p].Ausfall)));
					}

					myps[p] = iArr[p].param;
					myps[p].m_mehrjahresrisikomenge = SecondRun.m_ekb[al].MehrjahresRisikomenge(p);
					// Period 0 takes its conditional default probability from the abort condition
					// itself, or zero when there is none. Later periods read PD2, which the block
					// above seeds with zero in the "never" case.
					if (p == 0)
					{
						if(never)
						{
							myps[p].BedingterAusfall = 0;
						}
						else
						{
							myps[p].BedingterAusfall = findings.Likeliness[SecondRun.m_abortcondition, p, al].Probability;
						}
					}
					else
					{
						myps[p].BedingterAusfall = findings.Likeliness["PD2", p, al].Probability;
					}
					// Period 0 has no predecessor, so UpdateWACC gets null. Every later period
					// chains onto the parameters of the period before.
					if (p == 0)
					{
						iArr[p].UpdateWACC(null);
					}
					else
					{
						iArr[p].UpdateWACC(myps[p - 1]);
					}
				}

			double nConsAgreement1 = 0.0;
			double nConsAgreement2 = 0.0;
			int Verbesserung0ID = 0;
			int Verbesserung1ID = 0;
			int[] UmschuldungPro = new int[2];
			int[] UmschuldungPool = new int[2];
			// loops by the first default period without (V) and with restructuring (W), MaxPeriods for none
			int[,] VW = new int[findings.MaxPeriods + 1, findings.MaxPeriods + 1];
			int[] ausfall = new int[2];
			UmschuldungPro[0] = 0;
			UmschuldungPro[1] = 0;
			UmschuldungPool[0] = 0;
			UmschuldungPool[1] = 0;

			// Constant parts of the indices and the constant Ausfall values are set once here,
			// before any loop runs.
			for (int p = 0; p < findings.MaxPeriods; ++p)
				for (int al = 0; al < 2; al++)
					Idx[al][p].UpdateConst();

			for (int i = 0; i < constant.Count; i++)
				constant[i].Update();

			var nonZerosWithFirstDate = new System.Collections.Generic.List<KreditSpiegel.DispowertAbsolute>[2] {
					new System.Collections.Generic.List<KreditSpiegel.DispowertAbsolute>(),
					new System.Collections.Generic.List<KreditSpiegel.DispowertAbsolute>() };

			for (int al = 0; al < 2; al++)
			{
				// This cast relies on period 0 of each alternative carrying a Normalizer whose
				// ComputeZinsaufwand is a DispoZinsaufwand, as SaniNormalizerComponent sets up.
				var dispos = ((KreditSpiegel.DispoZinsaufwand)((Normalizer)m_alt[al][0].Normalizer).ComputeZinsaufwand).Dispos;
				foreach (var kdisp in dispos)
				{
					var ddispo = new KreditSpiegel.DispowertAbsolute(kdisp.id, findings.MaxPeriods, kdisp.Limit, kdisp.Aushaftung,
						kdisp.RecoveryRate, DiskontParam, SecondRun.m_rlz);
					for (int p = 0; p < findings.MaxPeriods; ++p)
					{
						// Looks up the drop-zone value named after the dispo id. For example, id
						// K1 in period 2 of alternative 1 gives
						// ResultName("K1_NormUebInanspruchnahme", 2, 1). The value must exist and
						// be buffered for every loop, or a NotSupportedException is thrown.
						var val1 = m_ini.DropZone[new ResultName(kdisp.id + "_NormUebInanspruchnahme", p, al)];
						if (val1 == (IValueTarget<double>)null)
							throw new NotSupportedException("Dispo Inanspruchnahme not found");
						var loop1 = val1.AsLoopValue;
						if (loop1 == null)
							throw new NotSupportedException("Dispo Inanspruchnahme not full buffered");
						ddispo.IndexNormUebInanspruchnahme[p] = loop1;

						var val2 = m_ini.DropZone[new ResultName(kdisp.id + "_NormUebZinsaufwand", p, al)];
						if (val2 == (IValueTarget<double>)null)
							throw new NotSupportedException("Dispo Zinsaufwand not found");
						var loop2 = val2.AsLoopValue;
						if (loop2 == null)
							throw new NotSupportedException("Dispo Zinsaufwand not full buffered");
						ddispo.IndexNormUebZinsaufwand[p] = loop2;
					}
					nonZerosWithFirstDate[al].Add(ddispo);
				}
			}

			for (int l = 0; l < m_loops; ++l)
			{
				// Pull moves the drift to loop l, and the updates that follow then copy the drawn
				// abort conditions into the Ausfall flags. This must happen before ps is read in
				// this loop.
				drift.Pull(l);

				for (int i = 0; i < updater.Count; i++)
					updater[i].Update();

				// The valuation basis is computed for each alternative. nConsAgreement2 sums the
				// alternative-0 value and nConsAgreement1 sums the alternative-1 value, and both
				// are averaged after the loops.
				double unw1 = un.Wertgrundlage(ps[0], BankRenditen.AusfallRest(SecondRun.m_sp, findings, 0));
				double unw2 = un.Wertgrundlage(ps[1], BankRenditen.AusfallRest(SecondRun.m_sp, findings, 1));
				nConsAgreement2 += unw1;
				nConsAgreement1 += unw2;
				double vb1 = SecondRun.m_wertaenderungen.Investor1(unw2);

				double vb0 = SecondRun.m_wertaenderungen.Alteigentuemer1(unw1, unw2, ps[1][0].nettobankverbindlichkeiten, ps[0][0].nettobankverbindlichkeiten);
				// These count the loops in which the investor or the old owners gain. The counts
				// become frequencies after the loops.
				if (vb1 > 0)
					++Verbesserung1ID;
				if (vb0 > 0)
					++Verbesserung0ID;

				for (int al = 0; al < 2; ++al)
				{
					// einmalig bei der Sanierung oder bei externer Umschuldung
					bool pool2 = false;

					UWSaniParameter[] myps = ps[al];

					// Finds the first period flagged as a default. For example, with 5 periods and
					// the first flag in period 2, ausfall is 2; with no flag it is 5.
					int ausfallid = -1;
					for (int p = 0; p < findings.MaxPeriods; ++p)
						if (myps[p].Ausfall)
						{
							ausfallid = p;
							break;
						}
					ausfall[al] = ausfallid < 0 ? findings.MaxPeriods : ausfallid;
					// A loop without default joins the refinancing pool. It counts as
					// refinanceable when the last period's free cash flow divided by WACC exceeds
					// net bank liabilities: 10 / 0.08 = 125 > 100 qualifies.
					if (ausfallid < 0)
					{
						UmschuldungPool[al]++;
						UWSaniParameter lastps = myps[myps.Length - 1];
						if ((lastps.freecashflow / lastps.wacc) > lastps.nettobankverbindlichkeiten)
						{
							// externe Umschuldung möglich, ganze Laufzeit ohne Ausfall			
							pool2 = true;
							UmschuldungPro[al]++;
						}
						foreach (var dispo in nonZerosWithFirstDate[al])
						{
							dispo.AddValueOhneAusfall(pool2);
						}
					}
					else
					{
						// In a loop with a default, each dispo is updated for this loop and valued
						// from the default period.
						foreach (var dispo in nonZerosWithFirstDate[al])
						{
							dispo.Update(l);
							dispo.AddValueMitAusfall(ausfallid);
						}
					}
				}
				VW[ausfall[0], ausfall[1]]++;
			}

			// Names are shifted by one. With 5 periods, a loop with no default in either
			// alternative lands in V6W6, and every cell is divided by the loop count.
			for (int i = 0; i <= findings.MaxPeriods; ++i)
				for (int j = 0; j <= findings.MaxPeriods; ++j)
					findings.AddLikeliness(new Likeliness(new ResultName(string.Format("V{0}W{1}", i + 1, j + 1), 0, 0), (double)VW[i, j] / m_loops));
			findings.AddLikeliness(new Likeliness(new ResultName("VerbesserungInvestor", 0, 0), (double)Verbesserung1ID
				/ (double)m_loops));
			findings.AddLikeliness(new Likeliness(new ResultName("VerbesserungAlteigentuemer", 0, 0),
				(double)Verbesserung0ID / (double)m_loops));
			// If no loop was free of default, the refinancing ratio is written as 0 to avoid
			// dividing by zero.
			if (UmschuldungPool[0] > 0)
				findings.AddLikeliness(new Likeliness(new ResultName("UmschuldungOhne", 0, 0),
					(double)UmschuldungPro[0] / (double)UmschuldungPool[0]));
			else
				findings.AddLikeliness(new Likeliness(new ResultName("UmschuldungOhne", 0, 0), 0));
			if (UmschuldungPool[1] > 0)
				findings.AddLikeliness(new Likeliness(new ResultName("UmschuldungMit", 0, 0),
					(double)UmschuldungPro[1] / (double)UmschuldungPool[1]));
			else
				findings.AddLikeliness(new Likeliness(new ResultName("UmschuldungMit", 0, 0), 0));

			// The value without restructuring uses the averaged alternative-0 basis together with
			// the previous year's net bank liabilities and equity.
			double unternehmenswertAlt = Sanierungsunternehmenswert.Unternehmenswert(
				nConsAgreement2 / m_loops,
				Vorjahr["nettobankverbindlichkeiten"],
				Vorjahr["eigenkapital"]);

			// Repayment through restructuring is the investor's equity contribution minus the
			// shareholder inflow, plus the mean NBVMinderung of alternative 1 over all periods.
			// For example, 50 - 10 + 5 + 5 = 50 lowers liabilities of 300 to 250 for the new
			// value.
			double tilgungSaniVz = SecondRun.m_sp.EKZInvestor - SecondRun.m_sp.ZuflussGesellschafter;
			for (int p = 0; p < findings.MaxPeriods; ++p)
				tilgungSaniVz += findings.Result["NBVMinderung", p, 1].mw;

			double unternehmenswertNeu = Sanierungsunternehmenswert.Unternehmenswert(
				nConsAgreement1 / m_loops,
				Vorjahr["nettobankverbindlichkeiten"] - tilgungSaniVz,
				Vorjahr["eigenkapital"]);

			findings.AddResult(new Result(new ResultName("UnternehmenswertOhneSanierung", 0, 0))
			{ mw = unternehmenswertAlt });
			findings.AddResult(new Result(new ResultName("UnternehmenswertMitSanierung", 0, 0))
			{ mw = unternehmenswertNeu });
			findings.AddResult(new Result(new ResultName("WertaenderungInvestor", 0, 0))
			{ mw = SecondRun.m_wertaenderungen.Investor2(unternehmenswertNeu) });
			findings.AddResult(new Result(new ResultName("WertaenderungAlteigentuemer", 0, 0))
			{ mw = SecondRun.m_wertaenderungen.Alteigentuemer2(unternehmenswertAlt, unternehmenswertNeu) });

			// Each dispo's accumulated total is averaged over the loops, giving one result per
			// dispo and alternative.
			foreach (var dispo in nonZerosWithFirstDate[0])
			{
				findings.AddResult(new Result(new ResultName(dispo.id + "_DispowertOhne", 0, 0))
				{ mw = dispo.Total / m_loops });
			}
			foreach (var dispo in nonZerosWithFirstDate[1])
			{
				findings.AddResult(new Result(new ResultName(dispo.id + "_DispowertMit", 0, 0))
				{ mw = dispo.Total / m_loops });
			}

			// WACC is written from whatever ps holds once the loops have finished.
			for (int p = 0; p < findings.MaxPeriods; ++p)
				for (int al = 0; al < 2; al++)
					findings.AddLikeliness(new Likeliness(new ResultName("WACC", p, al), ps[al][p].wacc));
		}

		/// <summary>
		/// The initializer is kept because AdditionalFindings reads the dispo loop values from its
		/// drop zone.
		/// </summary>
		public override Initializer SimInit()
		{
			m_ini = base.SimInit();
			return m_ini;
		}
	}
} // namespace
