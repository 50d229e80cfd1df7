using System;
using System.Data;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Aggr;
using teldarel.data;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Base of the instruments attached to a credit (swap, collar, credit cancellation, ...): name,
	/// currency, alternatives (mix) it acts in, and its income, costs and change of the credit's phases.
	/// </summary>
	public abstract class BaseInstrument : IMixable, IMixMember
	{
		public delegate void InstrumentEventHandler(BaseInstrument instrument);

		public event InstrumentEventHandler Modified;
		public event InstrumentEventHandler DeleteRequested;

		private string m_bezeichnung = "";
		private string m_waehrung = "EUR";
		private Mix m_mixe = Mix.Mix31;

		public string Bezeichnung { get => m_bezeichnung; set { if (value != m_bezeichnung) { m_bezeichnung = value ?? ""; OnModified(); } } }

		public string Waehrung { get => m_waehrung; set { if (value != m_waehrung) { m_waehrung = value; OnModified(); } } }

		[XmlIgnore]
		public Mix Mixe { get => m_mixe; set { if (value != m_mixe) { m_mixe = value; OnModified(); } } }

		[XmlAttribute("Mixe")]
		public int __Mixe { get => (int)m_mixe; set => m_mixe = (Mix)value; }

		public bool IsInMix(Mix mix) => (m_mixe & mix) != 0;

		public void OnModified() => Modified?.Invoke(this);

		public void OnDeleteRequested() => DeleteRequested?.Invoke(this);

		public void RequestDelete() => OnDeleteRequested();

		/// <summary>Day the instrument starts to act.</summary>
		[XmlIgnore]
		public abstract DateTime _Anfang { get; }

		public abstract IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, norlebex.Risikofaktor.Faktoreninventar fi);

		public abstract string GenericName(BaseKredit bi);

		/// <summary>Income (EUR) of the instrument in the interval.</summary>
		public abstract double ErtragEUR(Interval interval, Kreditphasen k, ZinsParam z);

		/// <summary>Costs (EUR) of the instrument in the interval.</summary>
		public abstract double Kosten(Interval interval, Kreditphasen k, ZinsParam z);

		/// <summary>Net payment of the instrument in the interval when it acts in the alternative.</summary>
		protected virtual double MixZahlung(Interval interval, Kreditphasen kr, ZinsParam zp) => ErtragEUR(interval, kr, zp) - Kosten(interval, kr, zp);

		public double Zahlung(Interval interval, Kreditphasen kr, ZinsParam zp, Mix mix) => IsInMix(mix) ? MixZahlung(interval, kr, zp) : 0;

		/// <summary>The phases of the credit as the instrument changes them (default: unchanged).</summary>
		public virtual Kreditphasen ModifyKredit(Kreditphasen k, ZinsParam zp) => k;

		public virtual bool HasZinsReference(string zins) => false;

		public virtual bool HasWaehrungReference(string waehrung) => waehrung == m_waehrung;

		/// <summary>Columns the instrument adds to the credit preview table.</summary>
		public virtual DataGridTextBoxColumn[] PreviewColumns(int myindex, int TotalInstruments) => new DataGridTextBoxColumn[0];

		public virtual void FillPreviewColumns(int myindex, DataRow dr, Interval interval, Kreditphasen k, ZinsParam z) { }

		public string MixMemberName => Bezeichnung;

		public override string ToString() => Bezeichnung;
	}
}
