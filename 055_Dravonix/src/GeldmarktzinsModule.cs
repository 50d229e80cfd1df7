/*
 * Drives the money-market rate in the simulation. GeldmarktzinsComponent reads the NORLEBEX.GMZ
 * data from the document and wraps it in one GeldmarktzinsEffect. On Register1 that effect
 * registers a triangular draw and looks up EUR12M_X, then hands out a GeldmarktzinsAction for the
 * regular stage. The action resolves the Geldmarktzins accessor in Initialize, and in Action it
 * writes the sum of both samples, floored at zero, into the period.
 */
using System;
using Evdavik;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.CodeDom.Compiler;
using Evdavik.Destiny;
using Evdavik.Sim;
using Evdavik.BaseData;
using Evdavik.Properties;
using Dravonix;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
using norlebex.Risikofaktor;

namespace Dravonix
{ 
  public class GeldmarktzinsData
  {
    public double Min;
    public double Mod;
    public double Max;

    public double EW
    {
      get
      {
        // Mean of the triangular distribution over the three values, e.g. Min 1, Mod 2, Max 6 give
        // 3.
        return (Min + Mod + Max) / 3.0;
      }
    }
  }

  public class GeldmarktzinsAction : IAction
  { 
    readonly Competence m_competence;
    IPropertyAccessor<double> m_zins;
    readonly Int<Dispenser> m_Random;
    readonly Int<Dispenser> m_EUR12MIndex;

    public GeldmarktzinsAction(Competence competence, Int<Dispenser> RandomIndex, Int<Dispenser> EUR12MIndex)
    {
      m_competence = competence;
      m_Random = RandomIndex;
      m_EUR12MIndex = EUR12MIndex;
    }


    public ICompetence Competence
    {
      get {
        return m_competence;
      }
    }
    
    public void Action(ActionParameter param)
    {
      // Example: a draw of -0.5 plus an EUR12M sample of 0.2 sums to -0.3 and is stored as 0.
      // Initialize must have set m_zins first.
      param.simperiod[m_zins] = Math.Max(0, param.RandomSample[m_Random] + param.RandomSample[m_EUR12MIndex]);
    }

    public void Initialize(ActionParameter param)
    {
      m_zins = param.SimTemplate.SafeWriteableAccessorOf<double>("Geldmarktzins");
    }
  }

  public class GeldmarktzinsEffect : Effect
  {
    GeldmarktzinsData m_data;
    private Int<Dispenser> m_RandomIndex, m_EUR12MIndex;
    
    public GeldmarktzinsEffect(GeldmarktzinsData data)
    {
      m_data = data;

      // Null data throws ArgumentNullException, so no effect is ever built without data.
      if (data == null)
        throw new ArgumentNullException("Geldmarkzins.Data");
    }
    
    public override IAction CreateStagedAction(ActionCreateParam param)
    {
      // The indexes passed here are assigned during Register1 in Initialize, so that step must
      // have run first; other stages get no action.
      if (param.stage == StageID.regular)
        return new GeldmarktzinsAction(new Competence{thread = param.thread}, m_RandomIndex, m_EUR12MIndex);
      else 
        return null;
    }

    public override void Initialize(Effect.Initializer ini)
    {
      switch (ini.action)
        {
          case IniAction.Register1:
            {
                var distribution = GenericAllocator.Create(
                    TriangularDistribution.Create(m_data.Min, m_data.Mod, m_data.Max));
                // Drawing.PerLoop matches the Dump text: one draw per loop.
                m_RandomIndex = ini.destiny.RegisterA(distribution, Destiny.Drawing.PerLoop, "Geldmarktzins");
                m_EUR12MIndex = ini.destiny.Find("EUR12M_X");
                if (!m_EUR12MIndex.IsValid)
                {
                    throw new InvalidOperationException("Error in Geldmarktzins, Risikofaktor EUR12M_X nicht gefunden");
                }
            };
            break;
        }
    }

    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine("Ziehung nur einmal pro Loop");
      writer.WriteLine("({0};{1};{2})", m_data.Min, m_data.Mod, m_data.Max);
    }

    public override string Description
    {
      get {
        return "Geldmarktzins-Dreiecksverteilung";
      }
    }

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);
      // Declares Geldmarktzins as a position this effect writes, combined with op.Add.
      ep.Add("Geldmarktzins", op.Add);
    }

  }

  public class GeldmarktzinsComponent : SimComponent
  { 
    protected GeldmarktzinsEffect m_effect;
    
    public override void CreateComponent(SimSetup setup)
    {
      var document = setup.Context.Get<IDocument>(Ctx.Document);
      
      // Without the NORLEBEX.GMZ member the extension is not active for this document, so the cast
      // below would have no data.
      if (false == document.Member.ContainsKey("NORLEBEX.GMZ"))
      {
        throw new InvalidProgramException("Geldmarktzins-Extension nicht aktiviert");
      }

      m_effect = new GeldmarktzinsEffect((GeldmarktzinsData)document["NORLEBEX.GMZ"]);
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
      // The single effect built in CreateComponent is added to every period passed in, so
      // CreateComponent must run first.
      ini.AddEffect(m_effect);
    }
  }

}
