using System;

using Evdavik.Infrastructure.Attributes;

namespace norlebex.uprofil
{
  // Attributklassen mit fixem EnumName; Attribute dieser Klasse dürfen mehrmals auftreten.
  [AttributeUsage (AttributeTargets.Class, AllowMultiple = true)]
  public class JaeAttribute : EnumClassAttribute
  {
    /// <summary>
    /// Fixed enum name shared by every JaE attribute; AllowMultiple lets one class carry several.
    /// </summary>
    public override string EnumName
    {
      get { return "JaE"; }
    }

    public JaeAttribute (string name, string description)
      : base (name, description)
    {
    }
  }
}
