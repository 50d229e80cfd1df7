/*
 * Models one loan and serializes it to XML: its face amount, currency, day-count calendar, start
 * date, an ordered list of repayment phases and the instruments attached to it. Setters raise
 * Modified or Renamed only when the value actually changes. Phase edits reach Modified through
 * handlers that the Phasen setter attaches. Valuation code reads the schedule through
 * Kreditphasen, which is rebuilt on every access unless LockPhasen has stored a static copy;
 * UnlockPhasen clears that copy again. ApplyInstrumenteMix lets instruments rewrite the phases and
 * wraps the result in a separate copy loan for evaluation.
 */
using System;
using System.Collections.Generic;
using Evdavik.Basics;
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;
using teldarel.data;
using System.Xml.Schema;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.Aggr;

namespace norlebex.KreditSpiegel
{
  /// <summary>
  /// XmlInclude lets XmlSerializer write and read these derived types wherever a BaseKredit-typed
  /// value is serialized.
  /// </summary>
  [XmlInclude(typeof(KreditLoeschung))]
  [XmlInclude(typeof(InstrumentKreditzins))]
  [XmlInclude(typeof(Tilgungsaussetzung))]
  [XmlInclude(typeof(Swap))]
  [XmlInclude(typeof(Swaption))]
  [XmlInclude(typeof(ZinsCollar))]
  public class BaseKredit : IMixMember, IMixable
  {
    // Sim
    public delegate void ActivateEventHandler();
    public event ActivateEventHandler Activate;
    public delegate void ModifiedEventHandler(BaseKredit k);
    public event ModifiedEventHandler Modified;
    public delegate void RenamedEventHandler(BaseKredit k);
    public event RenamedEventHandler Renamed;
    public delegate void InstrumentAddedEventHandler(BaseKredit k, BaseInstrument i, norlebex.Risikofaktor.Faktoreninventar fi);
    public event InstrumentAddedEventHandler InstrumentAdded;
    public delegate void InstrumentRemovedEventHandler(BaseKredit k, BaseInstrument i, norlebex.Risikofaktor.Faktoreninventar fi);
    public event InstrumentRemovedEventHandler InstrumentRemoved;
    public delegate void DeletedEventHandler(BaseKredit k);
    public event DeletedEventHandler Deleted;

    public string id { get; set; } // Für die Präsentation 22:47 9-7-2019
    // Parameter
    protected DateTime m_anfang = new DateTime(2000, 1, 1);
    protected string m_bezeichnung;
    protected List<BaseInstrument> m_Instrumente = new List<BaseInstrument>();
    protected string m_Kalender = "Act/Act";
    /// <summary>
    /// When set, Kreditphasen returns this object instead of building a new schedule; only
    /// LockPhasen and UnlockPhasen change it, and as a private field it is not written by
    /// XmlSerializer.
    /// </summary>
    private Kreditphasen m_lockedPhasen;
    protected Mix m_Mixe;
    protected double m_nominal;
    protected List<KreditPhase> m_phasen = new List<KreditPhase>();
    protected string m_waehrung = "EUR";
    public bool Hausbankkredit, Haftungskredit;
    public Recovery RecoveryRate = new Recovery();
    public Recovery RecoveryRateSanierung = new Recovery();
    public double Wertansatz = 1;
    public string firma, bank; /* Für Präsentationszwecke */

    public BaseKredit() { }
    #region Konstruktoren

    /// <summary>
    /// Copy constructor used for instrument results. It takes the scalar settings and cloned
    /// recovery rates from Reference but the phases from ph. It starts with no instruments and
    /// attaches no phase handlers, so edits to those phases do not raise this copy's Modified; mix
    /// flags, lock, firma and bank keep their defaults.
    /// </summary>
    public BaseKredit(BaseKredit Reference, Kreditphasen ph)
    {
      this.id = Reference.id;
      this.m_bezeichnung = Reference.bezeichnung;
      this.m_nominal = Reference.nominal; this.m_waehrung = Reference.waehrung;
      this.m_anfang = Reference.anfang; this.m_Kalender = Reference.kalender;
      this.Hausbankkredit = Reference.Hausbankkredit; this.Haftungskredit = Reference.Haftungskredit;
      this.RecoveryRate = Reference.RecoveryRate.Clone(); this.RecoveryRateSanierung = Reference.RecoveryRateSanierung.Clone();
      this.Wertansatz = Reference.Wertansatz;
      this.m_Instrumente = new List<BaseInstrument>();
      this.m_phasen = new List<KreditPhase>();
      this.m_phasen.AddRange(ph.phasen);
    }
    #endregion

    /// <summary>
    /// Appends the instrument and raises InstrumentAdded with the given inventory. A blank name is
    /// replaced by the generic name, then suffixed until it is unique under a case-insensitive
    /// match: if "Cap" and "cap(1)" exist, the loop tries "Cap(1)" and settles on "Cap(2)". A name
    /// that was supplied is kept even if it duplicates another.
    /// </summary>
    public void AddInstrument(BaseInstrument bi, norlebex.Risikofaktor.Faktoreninventar fi)
    {
      if (bi.Bezeichnung == "")
      {
        bi.Bezeichnung = bi.GenericName(this);
        for (int i = 1; InstrumentExists(bi.Bezeichnung); ++i)
          bi.Bezeichnung = String.Format("{0}({1})", bi.GenericName(this), i);
      }
      m_Instrumente.Add(bi);
      this.InstrumentAdded?.Invoke(this, bi, fi);
    }

    /// <summary>
    /// Starts from the current schedule and lets each instrument in the mix rewrite it in list
    /// order, each one receiving the previous result. An instrument is applied only if it starts no
    /// earlier than the schedule start and no earlier than the first balance interval; the
    /// non-short-circuit &amp; evaluates both comparisons. The result is wrapped in a new loan via
    /// the copy constructor.
    /// </summary>
    public BaseKredit ApplyInstrumenteMix(ZinsParam z, Mix mix)
    {
      Kreditphasen phasen = Kreditphasen;
      foreach (var instrument in Instrumente)
        if (instrument.IsInMix(mix) && DateTime.Compare(instrument._Anfang, phasen.anfang) >= 0 &
          DateTime.Compare(instrument._Anfang, z.Bilanzintervalle[0].anfang) >= 0)
          phasen = instrument.ModifyKredit(phasen, z);
      return new BaseKredit(this, phasen);
    }

    public double Auszahlung(norlebex.Divers.Interval interval)
    {
      // Pays the full nominal only in an interval containing the start date, and nothing for an
      // overdraft loan whose first phase is PhaseDispo.
      if (!interval.Contains(anfang) || IsDispo)
        return 0;
      return nominal;
    }

    /// <summary>
    /// Sums repayments of all phases over a 1900–2100 window, walking the phases in order. Each
    /// phase sees a PhaseAbsolute holding its begin date and the residual left by the previous
    /// phase. After each phase the begin date advances by that phase's TotalLength, and the
    /// residual at the new date becomes the opening residual of the next phase. With the base
    /// IsValid, a zero nominal yields 0.
    /// </summary>
    public double GesamtTilgung(ZinsParam z)
    {
      if (!IsValid())
        return 0;

      PhaseAbsolute pa = new PhaseAbsolute()
      {
        Kredit = this,
        KreditBegin = anfang,
        PhaseBegin = anfang,
        RestschuldEndeVorphase = m_nominal
      };

      norlebex.Divers.Interval intForever = new norlebex.Divers.Interval(new DateTime(1900, 1, 1), new DateTime(2100, 01, 01), true);
      double sum=0;
      DateTime nextphase = anfang;
      for (int i=0; i<m_phasen.Count; i++)
      {
        KreditPhase p = m_phasen[i];
        // Tilgung runs before pa advances, so it sees this phase's own begin date and opening
        // residual.
        sum += p.Tilgung(pa, intForever, z);
        nextphase = p.TotalLength.Increase(nextphase);
        pa.RestschuldEndeVorphase = p.Restschuld(pa, nextphase, z);
        pa.PhaseBegin = nextphase;
      }
      return sum;
    }

    /// <summary>
    /// Returns whether the loan currency, any phase or any instrument refers to the given code, and
    /// adds a translated message for every hit instead of stopping at the first.
    /// </summary>
    public bool HatWaehrungReference(string zins, List<string> message)
    {
      bool thisReference = zins.Equals(waehrung);

      if (thisReference)
        message.Add(String.Format(String.Format(Evdavik.Central.Instance.Translator()["VC.FormatKredit"], this.bezeichnung)));

      foreach (KreditPhase ph in Kreditphasen.phasen)
      {
        if (ph.HasWaehrungReference(zins))
        {
          message.Add(String.Format(String.Format(Evdavik.Central.Instance.Translator()["VC.FormatKredit"], this.bezeichnung)));
          thisReference = true;
        }
      }

      if (Instrumente != null)
        foreach (var instrument in Instrumente)
          if (instrument.HasWaehrungReference(zins))
          {
            message.Add(String.Format(String.Format(Evdavik.Central.Instance.Translator()["VC.KreditUndInstrument"], this.bezeichnung, instrument.Bezeichnung)));
            thisReference = true;
          }
      return thisReference;
    }

    public bool HatZinsReference(string zins, List<string> message)
    {
      // There is no loan-level check here, so only phases and instruments can set the result.
      bool thisReference = false;

      foreach (KreditPhase ph in Kreditphasen.phasen)
      {
        if (ph.HasZinsReference(zins))
        {
          message.Add(String.Format(Evdavik.Central.Instance.Translator()["VC.FormatKredit"], bezeichnung));
          thisReference = true;
        }
      }

      if (Instrumente != null)
        foreach (var instrument in Instrumente)
          if (instrument.HasZinsReference(zins))
          {
            message.Add(String.Format(Evdavik.Central.Instance.Translator()["VC.KreditUndInstrument"], bezeichnung, instrument.Bezeichnung));
            thisReference = true;
          }
      return thisReference;
    }

    protected bool InstrumentExists(string name)
    {
      foreach (BaseInstrument i in m_Instrumente)
        if (String.Equals(i.Bezeichnung, name, StringComparison.OrdinalIgnoreCase))
          return true;
      return false;
    }

    public virtual bool IsValid()
    {
      return IsValid(new List<string>());
    }

    /// <summary>
    /// The base rule rejects only a zero nominal and adds a translated message; overrides can add
    /// further checks.
    /// </summary>
    public virtual bool IsValid(List<string> comments)
    {
      if (nominal == 0.0)
      {
        comments.Add(Evdavik.Central.Instance.Translator()["VC.KreditsummeNull"]);
        return false;
      }
      return true;
    }

    public void LockPhasen(ZinsParam zp)
    {
      // Kreditphasen returns this precomputed schedule, built with the given rates, until
      // UnlockPhasen clears it.
      m_lockedPhasen = new KreditphasenStatic(this, Phasen, zp);
    }

    public void OnActivate() => Activate?.Invoke();

    protected void OnModified() => Modified?.Invoke(this);

    protected void OnPhaseModified(KreditPhase ph) => OnModified();

    protected void OnZinsModified(norlebex.Risikofaktor.ZinsDefinition zins) => OnModified();

    public IPhaseControl[] PhaseControls(BaseKredit k, IDocument doc)
    {
      IPhaseControl[] pc = new IPhaseControl[m_phasen.Count];
      for (int i = 0; i < m_phasen.Count; ++i)
      {
        KreditPhase p = m_phasen[i];
        pc[i] = p.PhaseControl(k, doc);
      }
      return pc;
    }

    public void RemoveInstrument(BaseInstrument b)
    {
      // The event fires before the removal, so handlers still find the instrument in Instrumente;
      // no factor inventory is passed.
      this.InstrumentRemoved?.Invoke(this, b, null);
      m_Instrumente.Remove(b);
    }

    public void RequestDelete() => Deleted?.Invoke(this);

    public void UnlockPhasen()
    {
      m_lockedPhasen = null;
    }

    public double WertansatzKredit(DateTime at, ZinsParam z)
    {
      // Residual debt at the date scaled by Wertansatz, 1 by default: 80 000 residual with factor
      // 0.9 gives 72 000.
      return Kreditphasen.Restschuld(at, z) * Wertansatz;
    }

    [Obsolete("veraltet ? ")]
    public double Zahlung(DateTime begin, DateTime ende, System.Collections.Generic.Dictionary<string, object> context)
    {
      return Kreditphasen.Rate(new Divers.Interval(begin, ende, true), (ZinsParam)context["zp"]);
    }

    #region Properties

    public DateTime anfang
    {
      get => m_anfang;
      set
      {
        if (m_anfang != value)
        {
          m_anfang = value;
          Modified?.Invoke(this);
        }
      }
    }

    public string bezeichnung
    {
      get => m_bezeichnung;
      set
      {
        if (value != m_bezeichnung)
        {
          m_bezeichnung = value;
          Renamed?.Invoke(this);
        }
      }
    }

    public BaseInstrument[] Instrumente
    {
      // The getter returns a copy, so changing the array adds or removes nothing; AddInstrument
      // and RemoveInstrument raise events. The setter raises none.
      get => m_Instrumente.ToArray();
      set
      {
        m_Instrumente.Clear();
        if (value != null) m_Instrumente.AddRange(value);
      }
    }

    [XmlIgnore]
    public bool IsDispo => m_phasen.Count == 0 ? false : m_phasen[0] is PhaseDispo;

    public string kalender
    {
      get
      {
        // An invalid calendar name is replaced by the default in place, without raising Modified.
        if (!Evdavik.Aggr.Kalender.IsValid(m_Kalender))
          m_Kalender = Evdavik.Aggr.Kalender.Default;
        return m_Kalender;
      }
      set
      {
        if (m_Kalender != value)
        {
          m_Kalender = value;
          Modified?.Invoke(this);
        }
      }
    }

    [XmlIgnore]
    public Kreditphasen Kreditphasen => m_lockedPhasen ?? new Kreditphasen(this, Phasen);

    [XmlIgnore]
    public Mix Mixe { get => m_Mixe; set { if (value != m_Mixe) { m_Mixe = value; OnModified(); } } }
    /// <summary>
    /// Mix is used as a bit set: the loan belongs to a mix if they share any flag.
    /// </summary>
    public bool IsInMix(Mix mix) => (Mixe & mix) != 0;

    [XmlAttribute("Mixe")]
    public int __Mixe { get => (int)Mixe; set => m_Mixe = (Mix)value; }

    public string MixMemberName => this.bezeichnung;

    public double nominal 
    { 
      get => m_nominal; 
      set { if (value!=m_nominal) { m_nominal = value; Modified?.Invoke(this); } }
    }

    [XmlArrayItem("TilgungManuell", typeof(PhaseTilgungManuell))]
    [XmlArrayItem("Tilgungsfrei", typeof(PhaseTilgungsfrei))]
    [XmlArrayItem("ABS", typeof(PhaseABS))]
    [XmlArrayItem("Tilgung", typeof(PhaseTilgung))]
    [XmlArrayItem("Annuitaet", typeof(PhaseAnnuitaet))]
    [XmlArrayItem("AnnuitaetEnde", typeof(PhaseAnnuitaetEnde))]
    [XmlArrayItem("Schluss", typeof(PhaseSchluss))]
    [XmlArrayItem("Dispo", typeof(PhaseDispo))]
    [XmlArrayItem("Mezzanine", typeof(PhaseMezzanine))]
    [XmlArrayItem("Anleihe", typeof(PhaseAnleihe))]
    public KreditPhase[] Phasen
    {
      get => m_phasen.ToArray();
      set
      {
        // Handlers are removed from the old phases before replacement and added to the new ones,
        // so only current phases forward edits; the replacement itself raises no Modified.
        foreach (var ph in m_phasen)
          ph.Modified -= OnPhaseModified;
        m_phasen.Clear();
        if (value != null)
          m_phasen.AddRange(value);
        foreach (var ph in m_phasen)
          ph.Modified += OnPhaseModified;
      }
    }

    public string waehrung { get => m_waehrung; set { if (m_waehrung != value) { m_waehrung = value; Modified?.Invoke(this); } } }

    #endregion
  }
}
