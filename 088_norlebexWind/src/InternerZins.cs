/*
 * Computes an internal rate of return, a present value and a Baldwin rate for each simulation
 * period. It works from the yearly free cash flows of the whole alternative up to that period, and
 * it flags whether the yearly net cash flow never changes sign or changes sign more than once.
 * IZEffect looks up the two draw indices and registers the two flag data items at the Destiny
 * stage, and it adds the IZ1 and IZ2 conditions at the last period's Conditions stage. Its
 * regular-stage actions bind their properties in Initialize and compute every figure in Action.
 */
using System;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Compiler;
using Evdavik.Destiny;
using System.CodeDom.Compiler;
using Evdavik.DropZone;
using norlebex.IZ;

namespace norlebex.Wind
{
  public class InternerZinsAction : IAction
  {
    readonly Competence m_competence;

    readonly Int<Dispenser> m_SzenarioIndex;
    readonly Int<Dispenser> m_InvSummenIndex;

    readonly SimSzenario[] m_szenarien;
    readonly double[] m_QuartalsInvestitionenBuf;

    /// <summary>
    /// Holds one free cash flow per year and is sized MaxJahre, so the alternative must not have
    /// more sim periods than that for the copy loop to stay in range.
    /// </summary>
    readonly double[] m_FCFBuf;

    readonly double m_diskontfaktor;
    /// <summary>
    /// These are passed on only to Baldwin. The root search uses its own local constants, which
    /// share these names.
    /// </summary>
    readonly double m_habenzins, m_sollzins;
    
    IPropertyAccessor<double> m_fcf;
    IPropertyAccessor<double> m_iz;
    IPropertyAccessor<double> m_barwert;
    IPropertyAccessor<double> m_baldwin;
    IPropertyAccessor<bool> m_iz1;
    IPropertyAccessor<bool> m_iz2;

    /// <summary>
    /// MaxJahre fixes both buffer sizes. IZEffect passes period + 1, which covers years 0 through
    /// the current period.
    /// </summary>
    public InternerZinsAction(Competence competence, Int<Dispenser> SzenarioIndex, Int<Dispenser> InvSummenIndex, SimSzenario[] szenarien,int MaxJahre,double diskontfaktor,double habenzins, double sollzins)
    {
      m_competence = competence;
      m_SzenarioIndex = SzenarioIndex;
      m_InvSummenIndex = InvSummenIndex;

      m_szenarien = szenarien;
      m_QuartalsInvestitionenBuf = new double[MaxJahre * 4];
      m_FCFBuf = new double[MaxJahre];

      m_diskontfaktor = diskontfaktor;
      m_habenzins = habenzins; m_sollzins = sollzins;
    }

    #region IAction Member

    public ICompetence Competence
    {
      get { return m_competence; }
    }

    public void Action(ActionParameter param)
    {
      // Draws come from RandomSample here. The scenario value is truncated to an int and indexes
      // m_szenarien.
      int szind = (int)((RandomParameter)param).RandomSample[m_SzenarioIndex];
      SimSzenario szenario = m_szenarien[szind];
      double qInv = ((RandomParameter)param).RandomSample[m_InvSummenIndex];

      // Quartalsinvestitionen
      for (int i = 0; i < m_QuartalsInvestitionenBuf.Length; i++)
        m_QuartalsInvestitionenBuf[i] = szenario.InvShareQuartal[i] * qInv;

      // lokales Array kommt der Cachebehandlung der CPU entgegen
      for (int i = 0; i < param.alt.simperiods.Length; i++) m_FCFBuf[i] = param.alt.simperiods[i][m_fcf];

      // Anzahl Wechsel der FCF-Annualisierten - Discounted Payback Periode 
      // (nicht wirklich gedscoutet, ist aber der passende technische Term)
      int sign_change_count = 0;

      // Vorzeichentest (0 zaehlt als nicht negativ)
      double prod = m_FCFBuf[0];
      // This is the net value for year 0: its free cash flow minus its four quarterly investments.
      // For example, FCF 0, 50, 80 with investments 100, 0, 0 gives nets -100, 50, 80, which is
      // exactly one sign change.
      for (int q = 0; q < 4; q++) prod -= szenario.InvShareQuartal[q] * qInv;
      for (int i = 1; i < param.alt.simperiods.Length; i++)
      {
        double nprod = m_FCFBuf[i];
        for (int q = 0; q < 4; q++) nprod -= szenario.InvShareQuartal[i * 4 + q] * qInv;

        // Zero counts on the non-negative side, so nets -5, 0 count one change while 0, 5 count
        // none.
        if (((prod < 0) && (nprod >= 0)) || ((prod >= 0) && (nprod < 0)))
        {
          sign_change_count++;

          // Nach mehr als einem Vorzeichenwechsel interessieren weitere Wechsel nicht
          if (sign_change_count > 1) break;
        }

        prod = nprod;
      }

      // Kein Wechsel => IZ1 wahr
      m_iz1[param.simperiod] = sign_change_count == 0;

      // Wechsel mehr als 1 => IZ2 wahr
      m_iz2[param.simperiod] = sign_change_count > 1;

      if (sign_change_count == 0)  // Kein Vorzeichenwechsel / keine Investition => IZ ist nicht definiert
        param.simperiod[m_iz] = double.NaN;
      else
      {
        /*  Der Interne Zins ist der Zins, bei dem der Barwert 0 ist. Gesucht wird ein Intervall, an dessen Grenzen
         * der Barwert unterschiedliche Vorzeichen hat; darin wird die Nullstelle angenaehert.
         * Wird kein solches Intervall gefunden, ist der IZ nicht definiert.*/
        const double sollzins = (-0.999999);
        const double habenzins = (0);

        // With one sign change the search starts just above -100%; with more than one it starts at
        // 0.
        double lower = (sign_change_count == 1) ? sollzins : 0;
        double upper = 100.0/200.0; // Angenommenen Zins von 50% als obere Grenze
        // Each bound is classed by whether the present value there is non-negative. Bounds in
        // different classes bracket a root, which ComputeQuartal then narrows.
        bool lHas = InternerZinsfuss.Barwert(m_FCFBuf, m_QuartalsInvestitionenBuf, lower, 0.25) >= 0;
        bool uHas = InternerZinsfuss.Barwert(m_FCFBuf, m_QuartalsInvestitionenBuf, upper, 0.25) >= 0;
        if (lHas != uHas)
        {
          param.simperiod[m_iz] = InternerZinsfuss.ComputeQuartal(m_FCFBuf, m_QuartalsInvestitionenBuf, lower, upper);
        }
        else if (lHas)
        {
          // Falls keine Nullstelle im Intervall liegt, wird die obere Grenze verdoppelt,
          // bis der Barwert an der oberen Grenze negativ ist (Vorzeichenwechsel) oder die Grenze 10 erreicht
          do
          {
            // The old upper bound, already known to give a non-negative value, becomes the new
            // lower bound. Starting from 0.5, the tested bounds are 1, 2, 4, 8 and 16, and the
            // loop ends after 16 because 16 is not below 10. NaN therefore means the value was
            // still non-negative at a rate of 16.
            lower = upper;
            upper *= 2;
            uHas = InternerZinsfuss.Barwert(m_FCFBuf, m_QuartalsInvestitionenBuf, upper, 0.25) >= 0;
          } while (uHas && (upper < 10));
          if (uHas) param.simperiod[m_iz] = double.NaN;
          else param.simperiod[m_iz] = InternerZinsfuss.ComputeQuartal(m_FCFBuf, m_QuartalsInvestitionenBuf, lower, upper);
        }
        else
        {
          // Fehlerhandling um sicherzustellen dass lower<=0 <= upper (bei lower<0)
          if (sign_change_count > 1) 
          {
            // Both bounds gave negative values, so with several changes the search restarts from
            // -0.999999 with 0 as the upper bound. Only a non-negative value at that point gives a
            // bracket. With a single change lower already had this value, so the result is NaN.
            lower = sollzins; 
            if (InternerZinsfuss.Barwert(m_FCFBuf, m_QuartalsInvestitionenBuf, lower, 0.25) >= 0)
              param.simperiod[m_iz] = InternerZinsfuss.ComputeQuartal(m_FCFBuf, m_QuartalsInvestitionenBuf, lower, habenzins);
            else param.simperiod[m_iz] = double.NaN;
          }
          else param.simperiod[m_iz] = double.NaN;
       }
      }

      // The present value at the configured discount factor and the Baldwin rate are written in
      // every case, whatever the rate search produced.
      param.simperiod[m_barwert] = InternerZinsfuss.Barwert(m_FCFBuf, m_QuartalsInvestitionenBuf, m_diskontfaktor, 0.25);
      param.simperiod[m_baldwin] = InternerZinsfuss.Baldwin(m_FCFBuf, m_QuartalsInvestitionenBuf, m_habenzins, m_sollzins, 0.25);
    }

    /// <summary>
    /// Property-Zugriff
    /// </summary>
    public void Initialize(ActionParameter param)
    {
      // This must run before Action, which uses these accessors. The two condition names match the
      // bool data items that IZEffect registers at the Destiny stage.
      m_fcf = param.SimTemplate.SafeAccessorOf<double>("BewertZahlung");
      m_iz = param.SimTemplate.SafeAccessorOf<double>("InternerZins");
      m_barwert = param.SimTemplate.SafeAccessorOf<double>("Barwert");
      m_baldwin = param.SimTemplate.SafeAccessorOf<double>("BaldwinZins");
      m_iz1 = param.SimTemplate.SafeAccessorOf<bool>("_Condition_IZ1");
      m_iz2 = param.SimTemplate.SafeAccessorOf<bool>("_Condition_IZ2");
    }

    #endregion
  }

  public class IZEffect : Effect
  {
    Int<Dispenser> m_SzenarioIndex;
    Int<Dispenser> m_InvTotalIndex;

    readonly SimSzenarioHolder m_ssh;
    readonly double m_diskontfaktor;
    readonly double m_habenzins, m_sollzins;

    public IZEffect(SimSzenarioHolder ssh,double diskontfaktor,double habenzins, double sollzins)
    {
      m_ssh = ssh;
      m_diskontfaktor = diskontfaktor;
      m_habenzins = habenzins; m_sollzins = sollzins;
    }

    #region Effect Members

    public override IAction CreateStagedAction(ActionCreateParam param)
    {
      // Only the regular stage gets an action and other stages get null. period + 1 becomes
      // MaxJahre and fixes the action's buffer sizes.
      if (param.stage == StageID.regular) return new InternerZinsAction(new Competence(param.period, -1, param.thread), m_SzenarioIndex, m_InvTotalIndex, m_ssh.szenarien, param.period + 1, m_diskontfaktor,m_habenzins,m_sollzins);
      return null;
    }

    public override void Initialize(Initializer ini)
    {
      if (ini.action == IniAction.Destiny)
      {
        m_SzenarioIndex = ini.destiny.Find("Szenario");
        m_InvTotalIndex = ini.destiny.Find("Investitionssumme");

        // Registers the two bool data items that InternerZinsAction.Initialize binds by these same
        // names.
        ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<bool>("_Condition_IZ1"));
        ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<bool>("_Condition_IZ2"));
      }
      else if (ini.action == IniAction.Conditions)
      {
        // Conditions are added only once, at the last period. Each reads its flag through a
        // BoolCondition and targets a RegularConditionConditional named after its own result
        // field.
        if (ini.period == ini.MaxPeriods - 1)
        {
          ConditionInitializer cinit = ini.conditions;

          ConditionRequest cRequest1 = new ConditionRequest("IZ1", new Competence(0, ini.Alternative.nr));
          cRequest1.Source = new BoolCondition("IZ1");
          cRequest1.Field.AddTarget(new RegularConditionConditional(cRequest1.Field.ResultName));
          cinit.AddCondition(cRequest1);

          ConditionRequest cRequest2 = new ConditionRequest("IZ2", new Competence(0, ini.Alternative.nr));
          cRequest2.Source = new BoolCondition("IZ2");
          cRequest2.Field.AddTarget(new RegularConditionConditional(cRequest2.Field.ResultName));
          cinit.AddCondition(cRequest2);
        }
      }
    }

    public override void Dump(IndentedTextWriter writer)
    {
    }

    public override string Description
    {
      get { return "Interner Zins + Barwert"; }
    }
    #endregion

    #region IClaim Member

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);

      ep.Add("InternerZins", op.rw);
      ep.Add("Barwert", op.rw);
      ep.Add("BaldwinZins", op.rw);

      ep.Add("IZ1", op.rw);
      ep.Add("IZ2", op.rw);
    }
    #endregion
  }
}
