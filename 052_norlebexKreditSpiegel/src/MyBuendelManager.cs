/*
 * Gathers a document's credit instruments and currency hedges into mixes and into labelled display
 * groups. InstrumenteToMix reads the credit inventory and the hedge collection from the document.
 * It keeps each instrument whose IsIndexInMix accepts the mix number and pairs it with its owning
 * credit or hedge collection. The three protected Lines methods are lazy iterators for subclasses.
 * Each yields at most one InstrumentGroup per credit or per collection, and yields nothing when no
 * member qualifies.
 */
using System;
using System.Collections.Generic;
using teldarel.data;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.Aggr;


namespace norlebex.KreditSpiegel
	{
	public abstract class MyBuendelManager : BuendelManager
		{
		public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
			{
			InstrumentenBuendel.Mix r = new InstrumentenBuendel.Mix(mix);
			Kreditinventar kreditinventar = doc.Get<Kreditinventar>(KS.Kredite);
			foreach (BaseKredit kr in kreditinventar.kredite)
				{
				foreach (BaseInstrument member in kr.Instrumente)
					{
					if (member.IsIndexInMix(mix))
						r.Add(kr, member);
					}
				}
			Waehrungsabsicherungen waehrungsabsicherungen = doc.Get<Waehrungsabsicherungen>(KS.Waehrungsabsicherungen);
			foreach (Waehrungsabsicherung member in waehrungsabsicherungen.absicherungen)
				{
				if (member.IsIndexInMix(mix))
					r.Add(waehrungsabsicherungen, member);
				}
			return r;
			}
		protected IEnumerable<InstrumentGroup> LinesKreditDerivate(IReadonlyDoc doc)
			{
			List<InstrumentGroupMember> derivat = new List<InstrumentGroupMember>();
			Kreditinventar kreditinventar = ((FastWrap<Kreditinventar>)KS.Kredite.Wrap((IDoc)doc)).Content;
			// The start of the first planning year limits which derivatives are listed, so the
			// document must hold at least one planning year.
			DateTime PlanBeg = doc.PlanJahresabschluesse()[0].startdate;
			foreach (BaseKredit kr in kreditinventar.kredite)
				{
				if (kr.Instrumente.Length == 0) continue;

				derivat.Clear();
				foreach (BaseInstrument member in kr.Instrumente)
					{
					// An instrument qualifies only if it starts on or after both the credit's
					// start and the planning start. Earlier instruments are dropped, and a credit
					// left with none yields no group.
					if (DateTime.Compare(member._Anfang, kr.anfang) >= 0 && DateTime.Compare(member._Anfang, PlanBeg) >= 0)
						derivat.Add(new KreditGroupMember(kr.Kreditphasen,member, $"Derivat {member.Bezeichnung}", false));
					}

				if (derivat.Count > 0)
					yield return new InstrumentGroup(kr.bezeichnung, derivat);
				}
			}
		protected IEnumerable<InstrumentGroup> LinesOptionalerKreditspiegel(IReadonlyDoc doc, string member, string title)
			{

			// The inventory is looked up under the caller-supplied member name. When it is null
			// nothing is yielded; otherwise every credit becomes one member of a single group
			// headed by title.
			Kreditinventar kreditinventar = new FastWrap<Kreditinventar>((IDoc)doc, member).Content;
			if (kreditinventar != null)
				{
				List<InstrumentGroupMember> derivat = new List<InstrumentGroupMember>();
				foreach (BaseKredit kr in kreditinventar.kredite)
					{
					derivat.Add(new KreditGroupMember(null, kr, kr.bezeichnung, false));
					}
				if (derivat.Count > 0)
					yield return new InstrumentGroup(title, derivat);
				}
			}
		protected IEnumerable<InstrumentGroup> LinesWaehrungsabsicherungen(Waehrungsabsicherungen wa)
			{
			// A null or empty hedge collection yields no group at all.
			if (wa != null)
				{
				List<InstrumentGroupMember> derivat = new List<InstrumentGroupMember>();
				foreach (Waehrungsabsicherung member in wa.absicherungen)
					{
					derivat.Add(new InstrumentGroupMember(member, member.bezeichnung, false));
					}
				if (derivat.Count > 0)
					yield return new InstrumentGroup("Währungsabsicherungen", derivat);
				}
			}
		}

	}
