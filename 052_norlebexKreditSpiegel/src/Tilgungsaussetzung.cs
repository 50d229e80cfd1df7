using System;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using norlebex.Divers;
using norlebex.Risikofaktor;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Suspension of repayment: from AnfangWirkung for the time Span the credit pays interest
	/// only; the phases after it follow later by that time.
	/// </summary>
	public class Tilgungsaussetzung : BaseInstrument
	{
		private DateTime m_AnfangWirkung = DateTime.Today;
		private DaySpan m_span = new DaySpan(1, 0, 0);

		public DateTime AnfangWirkung { get => m_AnfangWirkung; set { if (value != m_AnfangWirkung) { m_AnfangWirkung = value; OnModified(); } } }

		public DaySpan Span { get => m_span; set { m_span = value; OnModified(); } }

		public override DateTime _Anfang => m_AnfangWirkung;

		public override IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, Faktoreninventar fi)
		{
			var ctrl = new FormTilgungsaussetzung();
			ctrl.SetErrorProvider(ep);
			return ctrl;
		}

		public override string GenericName(BaseKredit bi) => "Tilgungsaussetzung";

		public override double ErtragEUR(Interval interval, Kreditphasen k, ZinsParam z) => 0;

		public override double Kosten(Interval interval, Kreditphasen k, ZinsParam z) => 0;

		/// <summary>Splits the phase running at AnfangWirkung and puts a phase without repayment of length Span between the parts.</summary>
		public override Kreditphasen ModifyKredit(Kreditphasen k, ZinsParam zp)
		{
			int i = k.PhaseAt(m_AnfangWirkung);
			if (i < 0 || m_span.IsEmpty) return k;
			PhaseEnumerator ie = new PhaseEnumerator(k, zp);
			for (int l = 0; l <= i; l++) ie.MoveNext();
			PhaseAbsolute cur = ie.Current;
			var frei = new PhaseTilgungsfrei { TotalLength = m_span, Zinssatz = cur.Phase.Zinssatz };
			var list = k.phasen.Take(i).ToList();
			KreditPhase[] parts = cur.PhaseBegin == m_AnfangWirkung.Date ? null : cur.Phase.Split(cur, m_AnfangWirkung.Date);
			if (parts == null)
			{
				if (cur.PhaseBegin != m_AnfangWirkung.Date) return k;
				list.Add(frei);
				list.Add(cur.Phase);
			}
			else
			{
				list.Add(parts[0]);
				list.Add(frei);
				list.Add(parts[1]);
			}
			list.AddRange(k.phasen.Skip(i + 1));
			return new Kreditphasen(k.kredit, list.ToArray());
		}
	}

	/// <summary>The option on a swap: the swap's payments, bought for Preis on the purchase date.</summary>
	public class Swaption : Swap
	{
		private double m_preis;

		public double Preis { get => m_preis; set { if (value != m_preis) { m_preis = value; OnModified(); } } }

		public override IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, Faktoreninventar fi)
		{
			var r = new FormSwaption();
			r.SetErrorProvider(ep);
			return r;
		}

		public override string GenericName(BaseKredit bi) => "Swaption";

		/// <summary>The price falls in the interval that holds the purchase date.</summary>
		public override double Kosten(Interval interval, Kreditphasen k, ZinsParam z) =>
			interval.Contains(Kaufdatum) ? z.ConvertToEUR(m_preis, Kaufdatum, Waehrung) : 0;
	}
}
