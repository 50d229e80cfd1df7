/*
 * Turns registered fluctuation impacts into simulation actions for each stage. In the first
 * initialization pass, each target that has elasticities is registered with the FluctuationSet. In
 * the second pass, one data generator per year and alternative is added for every fluctuation in
 * use, and the set is then marked initialized so that later registrations throw. For every stage
 * that is not aborted, Create builds the jitter sources and elasticity impacts valid for the
 * stage's alternative and groups the impacts by target into SimWirkung objects.
 * FluctuationImpactAction then updates the destiny sources before applying those groups. The
 * accessor methods locate the property holding a fluctuation's value, whose name is the set name
 * and the fluctuation name joined by an underscore.
 */
using norlebex.Jitter;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Sim;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Jitter = norlebex.Jitter;

namespace Evdavik.Fluctuation
{
 /// <summary>
 /// An effect with rank 100 that only performs the second-pass data setup for its set and never
 /// creates an action.
 /// </summary>
 public class InfluationSetReset:Effect
 {
  private readonly FluctuationSet m_set;

  public InfluationSetReset(FluctuationSet set)
  {
   m_set = set;
   Rank = 100;
   Name = "Fluctuationset_" + set.setname;
  }

  public override void Initialize(Initializer ini)
  {
   // Checking Initialized lets either this effect or FluctuationImpactEffect run the setup, and
   // only once per set, because SetInitialized throws on a second call.
   if (ini.action == IniAction.second)
    if (!m_set.Initialized)
    {
     foreach (var fluct in m_set.Definition.RealFluctuationInUse)
     {
      // The data name is built the same way as FluctuationSet.AccessorName: set name, underscore,
      // fluctuation name.
      ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(m_set.setname + "_" + fluct.Name));
     }

     m_set.SetInitialized();
    }
  }

  public override IAction CreateStagedAction(ActionCreateParam param)
  {
   return null;
  }
 }

 /// <summary>
 /// Runs the destiny sources and the grouped impacts of one stage. Both arrays are required, and a
 /// null for either throws.
 /// </summary>
 public class FluctuationImpactAction : IAction
 {
  protected readonly JitterDestinySource[]  m_rf;
  protected readonly SimWirkung[] m_wirkungen;
  protected readonly Competence m_Competence;

  public  FluctuationImpactAction(Competence competence,SimWirkung[] wirkungen, JitterDestinySource[] rf)
  {
   m_Competence = competence;
   m_wirkungen = wirkungen?? throw new ArgumentNullException(nameof(SimWirkung)+"[]");
   m_rf = rf?? throw new ArgumentNullException("SimRFWirkungNonConstant[]");
  }

  ICompetence IAction.Competence => m_Competence;
  void IAction.Action(ActionParameter param)
  {
   // The sources are updated first, so the impacts applied next read this period's rates rather
   // than the previous ones.
   for (int i = 0; i < m_rf.Length; i++)
   {
    m_rf[i].Action(param);
   }
   for (int i = 0; i < m_wirkungen.Length; i++)
   {
    m_wirkungen[i].Apply(param);
   }
  }

  void IAction.Initialize(ActionParameter param)
  {  
   // Initializes in the same order: the sources resolve their poll indices before the impacts are
   // set up.
   for (int i = 0; i < m_rf.Length; i++)
   {
    m_rf[i].Initialize(param);
   }
   for (int i = 0; i < m_wirkungen.Length; i++)
   {
    m_wirkungen[i].Initialize(param);
   }
  }

  public IEnumerable<string> ToCodeString()
  {
   return m_wirkungen.SelectMany(x => x.ToCodeString());
  }
 }

 public class FluctuationImpactEffect : Effect
 {
  #region Daten

  private readonly List<IFluctuationImpact> m_impacts;
  private readonly FluctuationSet m_set;

  public FluctuationImpactEffect(FluctuationSet ss, IEnumerable<IFluctuationImpact> wirkungen = null)
  {
   // Copies the given impacts into a new list, or starts empty. AddImpact may add more before
   // initialization.
   m_impacts = wirkungen?.ToList() ?? new List<IFluctuationImpact>();
   m_set = ss;
  }

  public string SetName => m_set.setname;

  public void AddImpact(IFluctuationImpact impact)
  {
   m_impacts.Add(impact);
  }

  /// <summary>
  /// True when any grouped effect targets fluct for this competence. Each call rebuilds all sources
  /// and impacts through Create.
  /// </summary>
  public bool AnyImpactForAlternative(StringID<Jitter.Fluct> fluct, ICompetence competence)
  {
   var created = Create(competence);
   return created.Item1.Any(x => x.Fluctuation == fluct);
  }

  protected (SimWirkung[], JitterDestinySource[]) Create(ICompetence competence)
  {
   // The factory supplies an empty list for a target that has not been seen yet, so the Add below
   // needs no existence check.
   AutoDictionary<StringID<Jitter.Fluct>, List<ElasticityImpact>> wirkungen = new AutoDictionary<StringID<Jitter.Fluct>, List<ElasticityImpact>>(x => new List<ElasticityImpact>());

   var list = new List<JitterDestinySource>();
   // Skips impacts with an empty target name and impacts whose filter rejects the competence's
   // alternative.
   foreach (var impact in m_impacts.Where(x => !string.IsNullOrEmpty(x.Target.Name)&&(x.ValidForAlternative(competence.Alternative))))
   {
    foreach (var elasticity in impact.ApplicableElasticities)
    {
     // When the provider returns no source for this competence, the elasticity contributes
     // nothing.
     var rf = elasticity.SourceProvider.CreateJitterSource(competence);
     if (rf != null)
     {
      //formel auf einen jitterwert anwenden
      var rfw = elasticity.CreateElasticityImpact(rf);

      //deklarierte jittersourcen zusammlen.
      if (rf is JitterDestinySource destiny)
      {
       // Only destiny sources are collected, because they need Initialize and Action calls;
       // constant sources hold a fixed rate.
       list.Add(destiny);
      }

      //Wirkungendict ergänzen
      if (rfw != null)
      {
       // Impacts on the same target end up in one list. Targets whose list stays empty are dropped
       // when the SimWirkung array is built.
       wirkungen[impact.Target].Add(rfw);
      }
     }
    }
   }

   // wirkungen um fluctuationfelder ergänzen
   return (wirkungen.Where(x => x.Value.Count > 0).Select(item => new SimWirkung(item.Key, item.Value, m_set.Definition[item.Key].AllowNegative, this)).ToArray(),list.ToArray());
  }

  #endregion

  public override void Initialize(Initializer ini)
  {
   // RegisterUsage throws for a target that is not defined in the set or that arrives after
   // initialization, so this pass has to precede the second one.
   if (ini.action == IniAction.first)
   {
    foreach (var impact in m_impacts)
    {
     if (impact.ApplicableElasticities.Any())
     {
      m_set.RegisterUsage(impact.Target);
     }
    }
   }

   if (ini.action == IniAction.second)
    if (!m_set.Initialized)
    {
     foreach (var fluct in m_set.Definition.RealFluctuationInUse)
     {
      // codegeneratoren buggen das mittlere jahr des sim aus. 
      // schwankung muss aber im umrechnungsjahr gesetzt sein. darum noch auf jahrrelatve collections umgestellt. 
      ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(m_set.setname + "_" + fluct.Name));
     }

     m_set.SetInitialized();
    }

  }

  /// <summary>
  /// Im erschaffen wird ein eventuell zu verwendender Risikofaktor bestimmt.
  /// </summary>
  public override IAction CreateStagedAction(ActionCreateParam param)
  {
   // An aborted stage gets no action.
   if (param.stage != StageID.aborted)
   {
    var(wirkungen, rflist) = Create(param.CreateCompetence());
    // A stage with no grouped effects gets no action.
    if (wirkungen.Length == 0)
     return null;

    return new FluctuationImpactAction(param.CreateCompetence(), wirkungen, rflist);
   }
   return null;
  }

  public override void Claim(EffectedPositions ep)
  {
   base.Claim(ep);
   // Claims are built with a fixed Competence(0, 0, 0) instead of a stage's competence, so impacts
   // whose filter rejects that competence's alternative claim nothing.
   foreach (var w in Create(new Competence(0, 0, 0)).Item1)
   {
    w.Claim(ep, m_set.setname);
   }
  }

  public override void Dump(IndentedTextWriter writer)
  {
  }

  public IPropertyAccessor<double> AccessorOf(IReadonlyTemplate template, IDType<Jitter.Fluct> fluctuation)
  {
   // Throws when no impact targets this fluctuation. The read-only variant falls back to a
   // constant instead.
   if (m_impacts.FirstOrDefault(x => x.Target.ID == fluctuation)!=null)
   {
    return template.SafeAccessorOf<double>(m_set.AccessorName(fluctuation));
   }
   else
    throw new InvalidOperationException();
  }


  public IReadOnlyAccessor<double> ReadOnlyAccessorOf(IReadonlyTemplate template, IDType<Jitter.Fluct> fluctuation)
  {
   if (m_impacts.FirstOrDefault(x => x.Target.ID == fluctuation) != null)
   {
    // A found property must also be read-only-capable, otherwise InvalidCastException is thrown.
    // Without a matching impact, the shared accessor that reads 1 is returned.
    return template.SafeAccessorOf<double>(m_set.AccessorName(fluctuation)) as IReadOnlyAccessor<double>??throw new InvalidCastException();
   }
   else
    return OneAccessor.Instance;
  }

  /// <summary>
  /// A shared read-only accessor whose value is always 1. Writes throw and CopyValue does nothing.
  /// </summary>
  private class OneAccessor : IReadOnlyAccessor<double>
  {
   public double this[PropertyProvider provider] { get => 1; set => throw new NotSupportedException(); }
   public string Name => "1";
   public IDType<Prop> ID { get; set; }
   public bool Writeable => false;
   public object get_Value(PropertyProvider provider) => 1d;
   public void set_Value(PropertyProvider provider, object value) => throw new NotSupportedException();
   public void CopyValue(PropertyProvider source, PropertyProvider target) { }

   public static readonly OneAccessor Instance=new OneAccessor();
   private OneAccessor()
   {
   }
  }

 }
}
