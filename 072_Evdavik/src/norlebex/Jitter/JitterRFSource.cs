/*
 * Jitter sources that supply a rate to elasticity impacts. JitterDestinySource draws its rate from
 * the current random poll: Initialize resolves the name risikofaktor + "_X" to a dispenser index,
 * and each Action call copies that poll entry into Rate, so Rate stays 0 until the first Action.
 * JitterConstantSource returns a rate fixed at construction. Two further sources transform the
 * poll value, one into a relative deviation from a plan value and one into a ratio against plan
 * value + 1.
 */
using norlebex.Jitter;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Sim;
using System.Diagnostics;
using System.Globalization;

namespace norlebex.Jitter
{
 [DebuggerDisplay("JitterDestinySource {m_risikofaktor}")]
 public class JitterDestinySource : IJitterSource
 {
  protected readonly string m_risikofaktor;
  protected Int<Dispenser> m_rf;
  protected double m_rate;

  readonly ICompetence m_compentence;

  public JitterDestinySource(string risikofaktor, ICompetence competence)
  {
   m_risikofaktor = risikofaktor;
   // Stays Invalid until Initialize resolves the dispenser.
   m_rf = Int<Dispenser>.Invalid;
   m_compentence = competence;
  }

  public double Rate => m_rate;

  public virtual void Initialize(ActionParameter param)
  {
   var poll = param.destiny.FindSafe(m_risikofaktor + "_X");
   m_rf = poll;
  }

  public ICompetence Competence => m_compentence;

  public virtual void Action(ActionParameter param)
  {
   // The parameter must be a RandomParameter, otherwise the cast throws InvalidCastException.
   var rp = ((RandomParameter)param);
   m_rate = rp.CurrentPoll[m_rf];
  }

  public virtual string ToCodeString()
  {
   return m_risikofaktor + "_X";
  }
 }

 [DebuggerDisplay("JitterConstantSource {m_risikofaktor}")]
 public class JitterConstantSource : IJitterSource
 {
  protected readonly string m_risikofaktor;
  protected double m_rate;

  public JitterConstantSource(string risikofaktor, double rate)
  {
   m_risikofaktor = risikofaktor;
   m_rate = rate;
  }

  public double Rate => m_rate;

  /// <summary>
  /// Emits the fixed rate, not the risk factor name.
  /// </summary>
  public string ToCodeString()
  {
   return m_rate.ToString(CultureInfo.InvariantCulture);
  }
 }

 [DebuggerDisplay("SimRFWirkungDiff {m_risikofaktor} Planwert:{planwert}")]
 public class SimRFWirkungDiff : SimRFWirkungDiff1
 {
  protected readonly double planwert;

  public SimRFWirkungDiff(string risikofaktor, double planwert, ICompetence competence) : base(risikofaktor, competence)
  {
   // Zero is rejected because Action divides by the plan value.
   if (planwert == 0)
    throw new System.InvalidOperationException();
   this.planwert = planwert;
  }

  public override void Action(ActionParameter rp)
  {
   // A poll of 110 against a plan of 100 gives (110 - 100) / 100 = 0.1.
   m_rate = (((RandomParameter)rp).CurrentPoll[m_rf] - planwert) / planwert;
  }

  public override string ToCodeString()
  {
   // Uses the bare risk factor name, without the "_X" suffix that the base source emits.
   return "(" + m_risikofaktor + " - " + planwert.ToString(CultureInfo.InvariantCulture) + ") / " + planwert.ToString(CultureInfo.InvariantCulture);
  }
 }

 [DebuggerDisplay("SimRFWirkungQuot {m_risikofaktor}")]
 public class SimRFWirkungQuot : JitterDestinySource
 {
  protected readonly double planwert1;

  public SimRFWirkungQuot(string risikofaktor, double planwert, ICompetence competence) : base(risikofaktor, competence)
  {
   // -1 is rejected because plan + 1 becomes the divisor.
   if (planwert == -1)
    throw new System.InvalidOperationException();
   this.planwert1 = planwert + 1;
  }

  public override void Action(ActionParameter rp)
  {
   // A poll of 0.1 against a plan of 0.05 gives 1.1 / 1.05, about 1.048.
   m_rate = (1 + ((RandomParameter)rp).CurrentPoll[m_rf]) / planwert1;
  }

  public override string ToCodeString()
  {
   return "(1 + " + m_risikofaktor + ") / " + planwert1.ToString(CultureInfo.InvariantCulture);
  }
 }

}

namespace norlebex.Jitter
{
 /// <summary>
 /// An empty type used only as the type argument of fluctuation IDs such as StringID&lt;Fluct&gt;
 /// and IDType&lt;Fluct&gt;.
 /// </summary>
 public class Fluct
 {
 }
}
