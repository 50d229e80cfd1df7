/*
 * Computes a per-period discounted cash flow value inside the Evdavik simulation. DCFEffect looks
 * up the scenario and investment-sum indices at the Destiny stage, then creates one DCFAction for
 * the regular stage with those indices, the scenario array and the discount factor. The action
 * binds its two properties in Initialize, and each Action call then builds the period's quarterly
 * investments and stores the DCF result in DCFYear.
 */
using System;
using Evdavik;
using Evdavik.Compiler;
using Evdavik.Sim;
using Evdavik.Destiny;
using System.CodeDom.Compiler;
using Evdavik.Properties;
using norlebex.IZ;

namespace norlebex.Wind
{
  public class DCFAction : IAction
  {
    readonly Competence m_competence;

    readonly Int<Dispenser> m_SzenarioIndex;
    readonly Int<Dispenser> m_InvSummenIndex;

    readonly SimSzenario[] m_szenarien;
    readonly double[] m_QuartalsInvestitionenBuf;

    readonly double m_diskontfaktor;
    
    IPropertyAccessor<double> m_fcf;
    IPropertyAccessor<double> m_dcf;

    public DCFAction(Competence competence, Int<Dispenser> SzenarioIndex, Int<Dispenser> InvSummenIndex, SimSzenario[] szenario,double diskontfaktor )
    {
      m_competence = competence;
      m_SzenarioIndex = SzenarioIndex;
      m_InvSummenIndex = InvSummenIndex;

      m_szenarien = szenario;
      // Four slots, one for each quarter of the current period; the buffer is reused and
      // overwritten on every Action call.
      m_QuartalsInvestitionenBuf = new double[4];
      m_diskontfaktor = diskontfaktor;
    }

    #region IAction Member

    public ICompetence Competence
    {
      get { return m_competence; }
    }

    public void Action(ActionParameter param)
    {
      // The scenario value from CurrentPoll is truncated to an int and used directly as an index,
      // so it must lie within m_szenarien.
      int szind = (int)((RandomParameter)param).CurrentPoll[m_SzenarioIndex];
      SimSzenario szenario = m_szenarien[szind];
      double qInv = ((RandomParameter)param).CurrentPoll[m_InvSummenIndex];

      // Investitionsstrukturen
      for (int i = 0; i < 4; i++)
        m_QuartalsInvestitionenBuf[i] = szenario.InvShareQuartal[i+4*((RandomParameter)param).Period] * qInv;

      // The buffer holds this period's quarter shares InvShareQuartal[4p..4p+3] scaled by the
      // investment sum; for Period 2, shares of 0.1 and a sum of 1000, slots 0 to 3 hold indices 8
      // to 11 times 1000, that is 100 each. These values and only this period's free cash flow go
      // to InternerZinsfuss.DCF.
      param.simperiod[m_dcf] = InternerZinsfuss.DCF(param.simperiod[m_fcf], m_QuartalsInvestitionenBuf, m_diskontfaktor,((RandomParameter)param).Period);
    }

    /// <summary>
    /// Property-Zugriff
    /// </summary>
    public void Initialize(ActionParameter param)
    {
      m_fcf = param.SimTemplate.SafeAccessorOf<double>("BewertZahlung");
      m_dcf = param.SimTemplate.SafeAccessorOf<double>("DCFYear");
    }

    #endregion
  }

  public class DCFEffect : Effect
  {
    Int<Dispenser> m_SzenarioIndex;
    Int<Dispenser> m_InvTotalIndex;

    readonly SimSzenarioHolder m_ssh;
    readonly double m_diskontfaktor;

    public DCFEffect(SimSzenarioHolder ssh, double diskontfaktor)
    {
      m_ssh = ssh;
      m_diskontfaktor = diskontfaktor;

    }

    #region Effect Members

    public override IAction CreateStagedAction(ActionCreateParam param)
    {
      // Only the regular stage gets an action and other stages get null. The indices passed on are
      // the ones Initialize found at the Destiny stage.
      if (param.stage == StageID.regular) return new DCFAction(new Competence(param.period, -1, param.thread), m_SzenarioIndex, m_InvTotalIndex, m_ssh.szenarien, m_diskontfaktor);
      return null;
    }

    public override void Initialize(Initializer ini)
    {
      if (ini.action == IniAction.Destiny)
      {
        m_SzenarioIndex = ini.destiny.Find("Szenario");
        m_InvTotalIndex = ini.destiny.Find("Investitionssumme");
      }
    }

    public override void Dump(IndentedTextWriter writer)
    {
    }

    public override string Description
    {
      get { return "DCFYear"; }
    }
    #endregion

    #region IClaim Member

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);

      ep.Add("DCFYear", op.rw);
    }
    #endregion
  }
}
