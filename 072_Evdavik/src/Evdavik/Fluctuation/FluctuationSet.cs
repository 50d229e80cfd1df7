/*
 * Holds a named collection of fluctuation definitions and records which of them are in use. Usage
 * is registered through RegisterUsage until SetInitialized is called; after that, both
 * RegisterUsage and a repeated SetInitialized throw. The in-use subset decides which
 * per-fluctuation data the effects create, and AccessorName builds the property name they look up
 * from the set name and the fluctuation name.
 */
using norlebex.Jitter;
using Evdavik.Algebra.Collections;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Linq;
using Jitter = norlebex.Jitter;

namespace Evdavik.Fluctuation
{
 public class FluctuationSet
 {
  public readonly string setname;
  private readonly FluctuationSet.Influences m_influences;
  
  public bool Initialized { get; private set; }

  public FluctuationSet(string FluctuationSetName, IEnumerable<IFluctuation> influences)
  {
   setname = FluctuationSetName;
   this.m_influences = new Influences(influences);
   Initialized = false;
  }

  public void SetInitialized()
  {
   // A second call throws, which is why the effects check Initialized before calling.
   if (Initialized)
    throw new InvalidOperationException("cannot register more items after initialization");
   Initialized = true;
  }

  public Influences Definition => m_influences;

  public void RegisterUsage(string name)
  {
   RegisterUsage(StringID<Jitter.Fluct>.Create(name));
  }
  public void RegisterUsage(StringID<Jitter.Fluct> name)
  {
   if (Initialized)
    throw new InvalidOperationException("cannot register more items after initialization");
   // A null name throws, and so does a name missing from the definitions; unknown names are never
   // added.
   if (name == null)
    throw new InvalidOperationException();

   if (!m_influences.UseIfFound(name))
    throw new InvalidOperationException("undefinierte fluctuation");
  }

  internal string AccessorName(IDType<Jitter.Fluct> fluctuation)
  {
   return AccessorName(fluctuation, setname);
  }

  /// <summary>
  /// The set name "PU" and a fluctuation "A" give "PU_A".
  /// </summary>
  static string AccessorName(IDType<Jitter.Fluct> fluctuation,string setname)
  {
   return setname + "_" + fluctuation.Name;
  }

  /// <summary>
  /// Maps each fluctuation name to its definition together with an in-use flag.
  /// </summary>
  public class Influences
  {
   class FluctuationWithUse
   {
    public readonly IFluctuation Fluctuation;
    public bool InUse { get;set; }
    public FluctuationWithUse(IFluctuation fluctuation)
    {
     this.Fluctuation = fluctuation;
    }
   }

   private readonly Dictionary<StringID<Jitter.Fluct>,FluctuationWithUse> fluctuations;  

   public Influences(IEnumerable<IFluctuation> fluctuations)
   {
    // ToDictionary throws on duplicate keys, so fluctuation names must be unique within one set.
    this.fluctuations = fluctuations.ToDictionary(x => x.Name, x => new FluctuationWithUse(x));
   }

   public IFluctuation this[StringID<Jitter.Fluct> key]
   {
    get
    {
     var s = Find(key);
     return s?.Fluctuation;
    }
   }

   private FluctuationWithUse Find(StringID<Jitter.Fluct> key)
   {
    if (!fluctuations.TryGetValue(key, out var s))
     return null;
    return s;
   }

   /// <summary>
   /// Sets the flag when the name exists. Registering the same name again only sets it again.
   /// </summary>
   internal bool UseIfFound(StringID<Jitter.Fluct> key)
   {
    var f = Find(key);
    if (f == null)
     return false;
    f.InUse = true;
    return true;
   }

   /// <summary>
   /// Evaluated lazily, so enumeration reflects the flags as they stand at that moment.
   /// </summary>
   public IEnumerable<IFluctuation> RealFluctuationInUse => fluctuations.Values.Where(x => x.InUse).Select(x => x.Fluctuation);

   /// <summary>
   /// Every defined fluctuation, whether it is in use or not.
   /// </summary>
   public IEnumerable<IFluctuation> Alle => fluctuations.Values.Select(x => x.Fluctuation);
  }
 }
}
