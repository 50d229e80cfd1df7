/*
 * Exposes one boolean property of a single PropertyProvider as a readable and writable condition
 * value.
 */
using System;
using Evdavik.DropZone;
using Evdavik.Properties;

namespace Evdavik.Sim
{
  public class ConditionValueBufferS : IConditionValue
  {
    private readonly IPropertyAccessor<bool> m_value;

    private readonly PropertyProvider m_prop;
    /// <summary>Konstruktor</summary>
    /// <param name="prop">PropertyProvider</param>
    /// <param name="name">Name der Bedingung</param>
    /// <param name="thread">Thread</param>
    public ConditionValueBufferS(PropertyProvider prop, string name, int thread)
    {
      if (null == prop)
      {
        // Rejecting null here means every later read and write has a provider.
        throw new ArgumentNullException("ConditionValue:prop");
      }
      m_prop = prop;


      // This is the same prefix MemberCondition adds, so a BoolCondition named X reads the value
      // stored here under X.
      m_value = prop.Template.SafeAccessorOf<bool>("_Condition_" + name);
      Thread = thread;
    }

    public int Thread{get;}
    

    public bool Value
    {
      get
      {
        return m_value[m_prop];
      }
      set
      {
        m_value[m_prop] = value;
      }
    }

    public bool Complied
    {
      get
      {
        // Complied and the Value getter return the same stored flag.
        return m_value[m_prop];
      }
    }
  }//eoc
}
