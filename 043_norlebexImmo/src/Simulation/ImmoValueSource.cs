/*
 * Reads a double from a named simulation property for results, but reports 0 for a property whose
 * SoldFlag is 2 once the run is aborted. Initialize must run before GetValue, because it resolves
 * both accessors; Clone keeps only the field name, so each copy needs its own Initialize.
 */
namespace norlebex.Immo.Simulation
{
  using norlebex.Risikofaktor;
  using Evdavik.Aggr;
  using Evdavik.BaseData;
  using Evdavik.Destiny;
  using Evdavik.Properties;
  using Evdavik.Sim;

  [System.Diagnostics.DebuggerDisplay("ImmoValueSource {m_fieldname}")]
  public class ImmoValueSource : IValueSource<double>
  {
    protected string m_fieldname;
    protected int m_bankrupt;
    protected IPropertyAccessor<double> m_templateindex;
    protected IPropertyAccessor<int> m_SoldFlag;

    public ImmoValueSource(string fieldname)
    {
      m_fieldname = fieldname;
    }


    public double GetValue(ActionParameter param)
    {
      // Both conditions must hold; in any other case the stored value is returned.
      if (param.Stage == StageID.aborted && m_SoldFlag[param.simperiod] == 2) // Immo sold in Asset Sales Effect
        return 0;
      else
        return m_templateindex[param.simperiod];
    }

    public void Initialize(ActionParameter param)
    {
      m_templateindex = param.SimTemplate.SafeAccessorOf<double>(m_fieldname);
      m_SoldFlag = param.SimTemplate.SafeAccessorOf<int>("SoldFlag");
    }

    public void Claim(EffectedPositions ep)
    {
      ep.Add(m_fieldname, op.SET);
    }

    public IValueSource<double> Clone()
    {
      return new ImmoValueSource(m_fieldname);
    }


    public string Name
    {
      get { return m_fieldname; }
    }
  }
}
