/*
 * Runs in the bankruptcy stage and sets the period's interest expenses, depreciation, real-estate
 * AfA, investment income and securities income to zero.
 */
namespace norlebex.Immo.Simulation
{
  using System;
  using Evdavik.Destiny;
  using Evdavik.Properties;
  using Evdavik.Sim;

  public class InBankruptAction : IAction
  {

    public ICompetence Competence { get { return Evdavik.Sim.Competence.Any; } }

    public InBankruptAction()
    {
    }
 
    public void Action(ActionParameter param)
    {
      param.simperiod["zinsaufwendungenDispo"] = 0;
      param.simperiod["zinsaufwendungenNonDispo"] = 0;
      // This position is written only when the template reports its accessor as writeable.
      if (param.SimTemplate.SafeAccessorOf("zinsaehnlicheaufwendungen").Writeable)
        param.simperiod["zinsaehnlicheAufwendungen"] = 0;
      param.simperiod["abschreibungenIM"] = 0;
      param.simperiod["abschreibungenUV"] = 0;
      param.simperiod["AfaImmo"] = 0;
      param.simperiod["beteiligungsertraege"] = 0;
      param.simperiod["wertpapierertraege"] = 0;
    }

    /// <summary>
    /// There are no accessors to resolve, because the positions are set by name.
    /// </summary>
    public void Initialize(ActionParameter param)
    {
    }
  }
}
