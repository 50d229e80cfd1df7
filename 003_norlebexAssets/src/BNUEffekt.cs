/*
 * Draws per-period values for the two simulated positions WachstumBanknotenumlauf and
 * MittelzuflussEigenveranlagung from triangular distributions. BNUComponent builds one BNUEffect
 * per plan period from six min/mode/max properties of the first alternative and hands each period
 * its effect. On an add initialization, an effect reuses or registers a shared per-period uniform
 * draw on [0,1] named Banknotenumlauf. In the regular stage it creates a BNUAction, which feeds
 * that single draw through the inverse CDF of both distributions, so both positions land on the
 * same quantile in a period.
 */
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.Sim;
using System;
using System.CodeDom.Compiler;

namespace norlebex.Assets;

/// <summary>
/// Triangular distribution with bounds min and max and mode plan. It expects min &lt;= plan &lt;=
/// max; otherwise GenerateSchaden can take the square root of a negative product.
/// </summary>
public class IllustrateDreieck
{
    protected readonly double m_min;
    protected readonly double m_plan;
    protected readonly double m_max;
    /// <summary>
    /// Share of the probability mass left of the mode, that is the CDF at plan; GenerateSchaden
    /// switches branches at this point.
    /// </summary>
    protected readonly double m_middle;
    protected readonly double m_planminwidth;

    protected readonly double m_planmaxwidth;

    public IllustrateDreieck(double min, double plan, double max)
    {
        m_min = min;
        m_max = max;
        m_plan = plan;
        double width = m_max - m_min;
        m_middle = (m_plan - m_min) / width;
        m_planminwidth = (m_plan - m_min) * width;
        // This is zero or negative whenever plan <= max, and GenerateSchaden multiplies it by the
        // non-positive x - 1, so the product under the square root stays non-negative.
        m_planmaxwidth = (m_plan - m_max) * width;
    }

    /// <summary>
    /// Inverse CDF that maps x in [0,1] to a value in [min,max]. Example with min 0, plan 1, max 4:
    /// middle is 0.25; x 0.25 gives 0 + sqrt(0.25*4) = 1, x 0.5 gives 4 - sqrt(0.5*12) ≈ 1.55, and
    /// x 1 gives 4. When min equals max, middle is NaN, the comparison is false, and the else
    /// branch returns max.
    /// </summary>
    public double GenerateSchaden(double x)
    {
        if (x <= m_middle)
            return m_min + Math.Sqrt(x * m_planminwidth);
        else
            return m_max - Math.Sqrt((x - 1.0) * m_planmaxwidth);
    }

    public bool IsConst
    {
        get
        {
            return m_max == m_min;
        }
    }

    /// <summary>
    /// Mean of the triangular distribution.
    /// </summary>
    public double EW
    {
        get
        {
            return (m_min + m_max + m_plan) / 3.0;
        }
    }

    public override string ToString()
    {
        return string.Format("Dreiecksverteilung({0};{1};{2}) EW={3}, IsConst={4}", m_min, m_plan, m_max, EW, IsConst);
    }
}

public class BNUAction : IAction
{
    /// <summary>
    /// Resolved by name in Initialize, so Action needs Initialize to have run first.
    /// </summary>
    private IPropertyAccessor<double> m_wbnu;
    private IPropertyAccessor<double> m_mzev;
    private IllustrateDreieck v_wbnu;
    private IllustrateDreieck v_mzev;
    private Int<Dispenser> m_RandomIndex;
    private Competence m_competence;

    public BNUAction(IllustrateDreieck wbnu, IllustrateDreieck mzev
        , Int<Dispenser> RandomIndex, Competence competence)
    {
        this.v_wbnu = wbnu;
        this.v_mzev = mzev;
        this.m_RandomIndex = RandomIndex;
        this.m_competence = competence;
    }

    #region IAction Member

    public ICompetence Competence
    {
        get { return m_competence; }
    }

    /// <summary>
    /// Expects param to be a RandomParameter. The same sample drives both distributions, so both
    /// written values sit at the same quantile.
    /// </summary>
    public void Action(ActionParameter param)
    {
        double spielraum = ((RandomParameter)param).RandomSample[m_RandomIndex];
        param.simperiod[m_wbnu] = v_wbnu.GenerateSchaden(spielraum);
        param.simperiod[m_mzev] = v_mzev.GenerateSchaden(spielraum);
    }

    public void Initialize(ActionParameter param)
    {
        m_wbnu = param.SimTemplate.AccessorOf<double>("WachstumBanknotenumlauf");
        m_mzev = param.SimTemplate.AccessorOf<double>("MittelzuflussEigenveranlagung");
    }

    #endregion
}

public class BNUEffect : Effect
{
    private IllustrateDreieck m_wbnu;
    private IllustrateDreieck m_mzev;

    private Int<Dispenser> m_RandomIndex;

    public BNUEffect(IllustrateDreieck wbnu, IllustrateDreieck mzev)
    {
        this.m_wbnu = wbnu;
        this.m_mzev = mzev;
        // Stays invalid until Initialize on an add action finds or registers the draw. It also
        // stays invalid when both distributions are constant, and then no action is created.
        this.m_RandomIndex = Int<Dispenser>.Invalid;
    }

    public override void Dump(IndentedTextWriter writer)
    {
        writer.WriteLine("Wachstum Banknotenumlauf: " + m_wbnu);
        writer.WriteLine("Wachstum Mittelzufluss: " + m_mzev);
    }

    /// <summary>
    /// Adds update claims for the two positions that BNUAction writes, on top of the base claims.
    /// </summary>
    public override void Claim(EffectedPositions ep)
    {
        base.Claim(ep);
        ep.Add("WachstumBanknotenumlauf", op.Update);
        ep.Add("MittelzuflussEigenveranlagung", op.Update);
    }

    public override void Initialize(Initializer ini)
    {
        base.Initialize(ini);
        if (ini.action != IniAction.add)
            return;
        // A draw is only needed when at least one distribution has spread. Calling Find first lets
        // effects that share the name Banknotenumlauf use one draw per period.
        if (!m_wbnu.IsConst || !m_mzev.IsConst)
        {
            this.m_RandomIndex = ini.destiny.Find("Banknotenumlauf");
            if (!m_RandomIndex.IsValid)
            {
                m_RandomIndex = ini.destiny.RegisterA(new SchadensverteilungIntervall(0, 1), Destiny.Drawing.PerPeriod, "Banknotenumlauf");
            }
        }
    }

    public override IAction CreateStagedAction(ActionCreateParam param)
    {
        // Returns null outside the regular stage and when both distributions are constant, so then
        // no action writes the two positions.
        if (param.stage == StageID.regular)
        {
            if (!m_wbnu.IsConst || !m_mzev.IsConst)
            {
                return new BNUAction(m_wbnu, m_mzev, m_RandomIndex, new Competence(param.period, -1, param.thread));
            }
        }
        return null;
    }
}

public class BNUComponent : SimComponent
{
    private BNUEffect[] effects;

    /// <summary>
    /// Must run before CreateEffects. It reads only the plan periods of alternative 0, and
    /// CreateEffects picks by period alone.
    /// </summary>
    public override void CreateComponent(SimSetup setup)
    {
        effects = new BNUEffect[setup.MaxPeriods];
        for (int i = 0; i < setup.MaxPeriods; i++)
        {
            PropertyProvider current = setup.Alternative[0].PlanPeriods[i];
            effects[i] = new BNUEffect(
                new IllustrateDreieck(
                    current["WachstumBanknotenumlauf_Min"] //min
                    , current["WachstumBanknotenumlauf_Mod"] //plan
                    , current["WachstumBanknotenumlauf_Max"] //max
                ),
                new IllustrateDreieck(
                    current["Mittelzufluss_Min"]
                    , current["Mittelzufluss_Mod"]
                    , current["Mittelzufluss_Max"]
                )
            );
        }
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
        // ini.Period indexes the array filled in CreateComponent and must be below
        // setup.MaxPeriods.
        ini.AddEffect(effects[ini.Period]);
    }
}
