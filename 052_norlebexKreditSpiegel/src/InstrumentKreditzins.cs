/*
 * Models an interest-rate change for a credit, in effect from AnfangWirkung for Span. ModifyKredit
 * builds a new Kreditphasen in which the affected phase is split and the covered piece carries a
 * clone of Zins. The preview columns and MixZahlung come from that modified credit, while cost and
 * yield are zero. Changes to AnfangWirkung, Span, Zins or the rate object raise OnModified.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using System.Xml.Serialization;
using norlebex.Divers;
using norlebex.Risikofaktor;
using System.Collections.Generic;
using System.ComponentModel;

namespace norlebex.KreditSpiegel
{
	public class InstrumentKreditzins : BaseInstrument
	{
		protected DateTime m_AnfangWirkung;
		protected DaySpan m_span;
		protected ZinsDefinition m_zins;

		public InstrumentKreditzins()
		{
			Waehrung = "EUR";
		}

		public override IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, Faktoreninventar fi)
		{
			FormZinsaenderung fz = new FormZinsaenderung();
			fz.SetErrorProvider(ep);
			return fz;
		}

		public override double ErtragEUR(Interval @int, Kreditphasen k, ZinsParam z)
		{
			return 0;
		}

		public override void FillPreviewColumns(int myindex, DataRow dr, Interval @int, Kreditphasen k, ZinsParam z)
		{
			string ITilgung = string.Format("ITilgung{0}", myindex + 1);
			string IZinsaufwand = string.Format("IZinsaufwand{0}", myindex + 1);

			// A change that starts before the credit or before the first balance interval gets
			// infinity in both columns instead of figures.
			if (DateTime.Compare(m_AnfangWirkung, k.anfang) < 0
			||  DateTime.Compare(m_AnfangWirkung, z.Bilanzintervalle[0].anfang) < 0)
			{
				dr[ITilgung] = double.PositiveInfinity;
				dr[IZinsaufwand] = double.PositiveInfinity;
			}
			else
			{
				Kreditphasen krModified = ModifyKredit(k, z);
				dr[ITilgung] = krModified.Tilgung(@int, z);
				dr[IZinsaufwand] = krModified.Zinsaufwand(@int, z);
			}
		}

		public override string GenericName(BaseKredit bi)
		{
			return Central.Instance.Translator()["VC.Zinsaenderung"];
		}

		public override bool HasZinsReference(string zins)
		{
			return zins.Equals(Zins.Varzins);
		}

		public override double Kosten(Interval @int, Kreditphasen k, ZinsParam z)
		{
			return 0;
		}

		protected override double MixZahlung(Interval @int, Kreditphasen kr, ZinsParam zp)
		{
			// The payment effect is the modified credit's Rate minus the unmodified credit's Rate
			// for the same interval.
			return ModifyKredit(kr, zp).Rate(@int, zp) - kr.Rate(@int, zp);
		}

		public override Kreditphasen ModifyKredit(Kreditphasen k, ZinsParam zp)
		{
			int KrIndex = k.PhaseAt(m_AnfangWirkung);
			// With no phase at the start date, the credit is returned unchanged, as it is whenever
			// a clone or split yields null.
			if (KrIndex < 0)
			{
				return k;
			}

			PhaseEnumerator peKr = new PhaseEnumerator(k, zp);
			// MoveNext runs KrIndex + 1 times, so Current is the phase that contains
			// AnfangWirkung.
			for (int n = 0; n <= KrIndex; n++)
			{
				peKr.MoveNext();
			}

			// When the change starts exactly on a phase boundary, that phase is replaced by a clone
			// with the new rate, limited to Span if the phase is longer.
			if (DateTime.Compare(peKr.Current.PhaseBegin, m_AnfangWirkung.Date) == 0)
			{ // Exact Phasen boundary

				KreditPhase phaseMod = peKr.Current.Phase.Clone();
				if (phaseMod == null)
				{
					return k;
				}
				phaseMod.Zinssatz = Zins.Clone();
				// The change ends before this phase does, so the phase is split at Ende and the
				// array grows by one: earlier phases, the modified clone cut to Span, the
				// remainder after Ende, then the later phases.
				if (Ende < peKr.Current.Phase.AbsoluteLength(peKr.Current.PhaseBegin).ende)
				{
					KreditPhase[] PhasenB = peKr.Current.Phase.Split(peKr.Current, Ende.Date);
					if (PhasenB == null)
					{
						return k;
					}
					phaseMod.TotalLength = Span;
					KreditPhase[] NewPhasenB = new KreditPhase[k.Length + 1];
					Array.Copy(k.phasen, NewPhasenB, KrIndex);
					NewPhasenB[KrIndex] = phaseMod;
					NewPhasenB[KrIndex + 1] = PhasenB[1];
					Array.Copy(k.phasen, KrIndex + 1, NewPhasenB, KrIndex + 2, k.Length - KrIndex - 1);
					return new Kreditphasen(k.kredit, NewPhasenB);
				}
				KreditPhase[] NewPhasen = new KreditPhase[k.Length];
				Array.Copy(k.phasen, NewPhasen, k.Length);
				NewPhasen[KrIndex] = phaseMod;
				return new Kreditphasen(k.kredit, NewPhasen);
			}

			List<KreditPhase> list = new List<KreditPhase>();
			// For a mid-phase start, the phase is split at the start date. If the change also ends
			// inside that phase, the original phase is split again at Ende and three pieces
			// replace it: the part before the start, the changed piece cut to Span, and the tail
			// after Ende.
			KreditPhase[] Phasen0 = peKr.Current.Phase.Split(peKr.Current, m_AnfangWirkung.Date);
			if (Phasen0 == null)
			{
				return k;
			}
			if (Ende < peKr.Current.Phase.AbsoluteLength(peKr.Current.PhaseBegin).ende)
			{ // aktuelle Kreditphase muss in drei Phasen gesplittet werden

				KreditPhase[] Phasen1 = peKr.Current.Phase.Split(peKr.Current, Ende.Date);
				if (Phasen1 == null)
				{
					return k;
				}
				list.Add(Phasen0[0]);
				Phasen0[1].TotalLength = Span;
				list.Add(Phasen0[1]);
				list.Add(Phasen1[1]);
			}
			else
			{
				list.AddRange(Phasen0);
			}
			// One phase is replaced by list.Count pieces; for example, 4 phases with a three-way
			// split give 4 - 2 + 3 + 1 = 6 entries.
			KreditPhase[] NewPhasen1 = new KreditPhase[k.Length - 2 + list.Count + 1];
			if (KrIndex > 0)
			{
				Array.Copy(k.phasen, NewPhasen1, KrIndex);
			}

			NewPhasen1[KrIndex] = list[0];
			list[1].Zinssatz = Zins.Clone();
			NewPhasen1[KrIndex + 1] = list[1];
			// p counts the inserted pieces and is the offset for copying the phases after KrIndex.
			int p = 2;
			if (list.Count > 2)
			{
				NewPhasen1[KrIndex + 2] = list[2];
				p = 3;
			}
			if (KrIndex < k.Length)
			{
				Array.Copy(k.phasen, KrIndex + 1, NewPhasen1, KrIndex + p, k.Length - KrIndex - 1);
			}
			return new Kreditphasen(k.kredit, NewPhasen1);
		}

		protected void OnZinsModified(object sender, PropertyChangedEventArgs args)
		{
			OnModified();
		}

		public override DataGridTextBoxColumn[] PreviewColumns(int myindex, int TotalInstruments)
		{
			DataGridTextBoxColumn tilgung = new DataGridTextBoxColumn();
			ILocalizeString locstr = Central.Instance.Translator();

			tilgung.MappingName = string.Format("ITilgung{0}", myindex + 1);
			tilgung.HeaderText = string.Format(locstr["VC.StrFormatTilgung"], myindex + 1, Bezeichnung);
			DataGridTextBoxColumn zinsaufwand = new DataGridTextBoxColumn();
			zinsaufwand.MappingName = string.Format("IZinsaufwand{0}", myindex + 1);
			zinsaufwand.HeaderText = string.Format(locstr["VC.StrFormatZinsaufwand"], myindex + 1, Bezeichnung);

			return new DataGridTextBoxColumn[] { tilgung, zinsaufwand };
		}

		public override DateTime _Anfang
		{
			get
			{
				return m_AnfangWirkung;
			}
		}

		public DateTime AnfangWirkung
		{
			get { return m_AnfangWirkung; }
			set
			{
				if (DateTime.Compare(value, m_AnfangWirkung) != 0)
				{
					m_AnfangWirkung = value;
					OnModified();
				}
			}
		}

		public DateTime Ende
		{
			// This is the last day covered: the start advanced by Span, minus one day.
			get { return m_span.Increase(m_AnfangWirkung).Subtract(new TimeSpan(1, 0, 0, 0)); }
		}

		[XmlIgnore]
		public Interval Laufzeit
		{
			get { return new Interval(AnfangWirkung, Ende, true); }
		}

		/// <summary>Length from AnfangWirkung</summary>
		public DaySpan Span
		{
			get { return m_span; }
			set
			{
				m_span = value;
				OnModified();
			}
		}

		public ZinsDefinition Zins
		{
			// The first read creates a default rate of 0.01 through the setter, which subscribes
			// to it and raises OnModified.
			get { return m_zins ?? (Zins = new ZinsDefinition(0.01)); }
			set
			{
				// The old rate object is unsubscribed before the new one is hooked up, so only
				// changes to the current object reach OnZinsModified.
				if (value != m_zins)
				{
					if (m_zins != null)
						m_zins.PropertyChanged -= OnZinsModified;
					m_zins = value;
					if (m_zins != null)
						m_zins.PropertyChanged += OnZinsModified;
					OnModified();
				}
			}
		}
	}
}
