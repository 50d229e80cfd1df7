/*
 * Describes which statistics are produced for each named result, and keeps three lists of such
 * descriptions. QuantilDefinition packs its choices into one flags value, which round-trips as
 * 'Name=int' text or as the Options XML attribute. Its bool setters set or clear the bits, some of
 * them pulling dependent flags in or out. QuantilCollection adds name-based deduplication and
 * removal of unnamed entries. QuantilManager holds the Results, Extras and Destiny collections,
 * merges repeated result names by OR-ing their options, and rebuilds the lists when the array
 * properties are assigned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Evdavik.Sim
{
  public class QuantilDefinition
  {
    string m_Name;
    options m_Options;
    static LabelFunctionDelegate labelFunction;

    public delegate string LabelFunctionDelegate(string key);
    /// <summary>
    /// When no function has been assigned, or null has been assigned, a label is the name
    /// unchanged; the function is static, so it applies to every instance.
    /// </summary>
    public static LabelFunctionDelegate LabelFunction{
      get => labelFunction ?? MyLabelFunction; 
      set => labelFunction= value; 
    }
    static string MyLabelFunction(string key) => key;

    /// <summary>
    /// Bits 0 to 3 request statistics, bits 6 and 7 charts, bits 8 to 11 the static flags, and bit
    /// 16 hides the entry; staticany covers bits 8 to 15.
    /// </summary>
    [Flags()]
    enum options
    {
      mean = 1,
      quantil = 2,
      histogram = 4,
      skewness = 8,

      meanchart = 64,
      qchart = 128,

      staticmean = 256,
      staticquantil=512,
      statichistogram=1024,
      staticcourtosis=2048,
      staticany = 0xFF00,
      hidden = 1<<16

    }
    public QuantilDefinition() { }

    public QuantilDefinition(string text)
    {
      FromString(text);
    }
    public QuantilDefinition(string name,
      bool mean, bool quantil, bool histogram, bool skewness,
      bool meangraphic, bool qgraphic)
    {
      Name = name;
      Mean = mean;
      Quantil = quantil;
      Histogram = histogram;
      Skewness = skewness;
      QGraphic = qgraphic;
      MeanGraphic = meangraphic;
    }


    public void FromString(string text)
    {
      // Exactly one '=' is required: 'Cost=5' gives the name Cost with mean and histogram, while a
      // number that fails to parse leaves the options empty instead of throwing.
      var parts = text.Split('=');
      if (parts.Length == 2)
      {
        m_Name = parts[0];
        int i = 0;
        int.TryParse(parts[1], out i);
        m_Options = (options)i;
      }
      else throw new InvalidOperationException("invalid initializer text " + text);
    }

    public override string ToString()
    {
      // The options are written as their int value, such as "X=3", which FromString can
      // read back.
      return string.Format("{0}={1}", m_Name, (int)m_Options);
    }

    [XmlAttribute("Options"), Browsable(false)]
    public int __options__
    {
      get { return (int)m_Options; }
      set { m_Options = (options)value; }
    }

    [XmlIgnore, Browsable(false)]
    public bool AnyStatic
    {
      get => (m_Options & options.staticany) != 0;
    }
    [XmlIgnore]
    public bool Hidden
    {
      get => m_Options.HasFlag(options.hidden);
      set
      {
        if (value != Hidden)
          if (value) m_Options |= options.hidden; else m_Options &= ~options.hidden;
      }
    }

    [XmlIgnore, Browsable(false)]
    public bool IsEmpty => m_Options == 0;

    public string Label => LabelFunction(Name);

    [XmlIgnore]
    public bool Mean
    {
      get => (m_Options & (options.mean | options.staticmean)) != 0;
      set
      {
        // Setting true adds only the plain mean bit; clearing also drops meanchart but never
        // staticmean, so Mean still reads true afterwards when staticmean is set.
        if (value != Mean)
          if (value) m_Options |= options.mean; else m_Options &= ~(options.mean | options.meanchart);
      }
    }
    [XmlIgnore]
    public bool MeanGraphic
    {
      get { return m_Options.HasFlag(options.meanchart); }
      set
      {
        // Turning the chart on also sets mean; turning it off leaves mean as it is.
        if (value != MeanGraphic)
          if (value) m_Options |= options.meanchart | options.mean; else m_Options &= ~options.meanchart;
      }
    }

    [XmlAttribute()]
    public string Name { set { m_Name = value; } get { return m_Name; } }
    [XmlIgnore]
    public bool QGraphic
    {
      get { return m_Options.HasFlag(options.qchart); }
      set
      {
        // Switching the quantile chart on also sets mean and quantil; switching it off clears only
        // qchart.
        if (value != QGraphic)
          if (value) m_Options |= options.qchart | options.mean | options.quantil; else m_Options &= ~options.qchart;
      }
    }
    [XmlIgnore]
    public bool Quantil
    {
      get => (m_Options & (options.quantil | options.staticquantil)) != 0;
      set
      {
        // Clearing also removes qchart but leaves staticquantil, so the getter can stay true.
        if (value != Quantil)
          if (value) m_Options |= options.quantil; else m_Options &= ~(options.quantil | options.qchart);
      }
    }
    [XmlIgnore]
    public bool Skewness
    {
      // Also reads true when staticcourtosis is set.
      get => (m_Options & (options.skewness | options.staticcourtosis)) != 0;
      set
      {
        if (value != Skewness)
          if (value) m_Options |= options.skewness; else m_Options &= ~options.skewness;
      }
    }
    [XmlIgnore]
    public bool StaticMean
    {
      get => m_Options.HasFlag(options.staticmean);
      set
      {
        if (value != StaticMean)
          if (value) m_Options |= options.staticmean; else m_Options &= ~options.staticmean;
      }
    }

    [XmlIgnore]
    public bool StaticQuantil
    {
      get => m_Options.HasFlag(options.staticquantil);
      set
      {
        if (value != StaticQuantil)
          if (value) m_Options |= options.staticquantil; else m_Options &= ~options.staticquantil;
      }
    }
    [XmlIgnore]
    public bool StaticHistogram
    {
      get => m_Options.HasFlag(options.statichistogram);
      set
      {
        if (value != StaticHistogram)
          if (value) m_Options |= options.statichistogram; else m_Options &= ~options.statichistogram;
      }
    }
    [XmlIgnore]
    public bool Histogram
    {
      get => (m_Options & (options.statichistogram | options.histogram)) != 0;
      set
      {
        if (value != Histogram)
          if (value) m_Options |= options.histogram; else m_Options &= ~options.histogram;
      }
    }
  }

  /// <summary>
  /// list-component from file content.xml
  /// </summary>
  public class QuantilCollection : BindingList<QuantilDefinition>
  {
    /// <summary>
    /// include entry, when it does not exists
    /// </summary>
    /// <param name="qd"></param>
    public void AddIfNotExists(QuantilDefinition qd)
    {
      // Names compare ordinally without case, so 'Cost' is skipped when 'COST' is already present.
      if (!this.Any(x => string.Equals(x.Name, qd.Name, StringComparison.OrdinalIgnoreCase))) this.Add(qd);
    }
    /// <summary>
    ///  include range
    /// </summary>
    /// <param name="list"></param>
    public void AddRange(IEnumerable<QuantilDefinition> list)
    {
      // Unlike AddIfNotExists, this adds every entry, duplicates included.
      foreach (var x in list)
        this.Add(x);
    }

    /// <summary>
    /// remove crap
    /// </summary>
    public void Repair()
    {
      // Each pass searches from the start and removes one entry with a null or empty name, looping
      // until none is left.
      QuantilDefinition qd;
      do
      {
        qd = this.FirstOrDefault(x => string.IsNullOrEmpty(x.Name));
        if (qd != null) Remove(qd);
      } while (qd != null);
    }
  }

  /// <summary>
  /// data-costume-class
  /// </summary>
  public class QuantilManager
  {
    public static readonly SettingsKey<QuantilManager> DefaultSettingsName = "Results";

    protected readonly QuantilCollection m_Extras = new QuantilCollection();
    protected readonly QuantilCollection m_Results = new QuantilCollection();
    protected readonly QuantilCollection m_Destiny = new QuantilCollection();

    public QuantilManager()
    {

    }

    /// <summary>
    /// Merges by name: a new name is appended to Results, while an existing entry keeps its object
    /// and gains the new bits, so options 1 and 4 give 5. This lookup is case-sensitive, unlike
    /// AddIfNotExists.
    /// </summary>
    public void AddDefinition(QuantilDefinition Quantil)
    {

      var x = this[Quantil.Name];
      if (x == null)
        m_Results.Add(Quantil);
      else
        x.__options__ |= Quantil.__options__;
    }

    [XmlElement("Extras")]
    public QuantilDefinition[] __Extras
    {
      get { return m_Extras.ToArray(); }
      // A null array keeps the current entries; otherwise the list is replaced, and of several
      // names equal without case only the first is kept.
      set
      {
        if (value != null)
        {
          m_Extras.Clear();
          foreach (var x in value)
            m_Extras.AddIfNotExists(x);
        }
      }
    }

    [XmlElement("Destiny")]
    public QuantilDefinition[] __Destiny
    {
      get { return m_Destiny.ToArray(); }
      set
      {
        if (value != null)
        {
          m_Destiny.Clear();
          foreach (var x in value)
            m_Destiny.AddIfNotExists(x);
        }
      }
    }

    [XmlElement("Quantil")]
    public QuantilDefinition[] __Quantile
    {
      get { return m_Results.ToArray(); }
      set
      {
        // Clears even for null, and routes each entry through AddDefinition so that repeated names
        // merge instead of being duplicated.
        m_Results.Clear();
        if (value != null)
        {
          foreach (var x in value)
            AddDefinition(x);
        }
      }
    }

    [XmlIgnore]
    public QuantilCollection Extras { get { return m_Extras; } }
    [XmlIgnore]
    public QuantilCollection Destiny { get { return m_Destiny; } }

    [XmlIgnore]
    public QuantilDefinition this[String key]
    {
      // Returns null when no result has exactly this name.
      get { return m_Results.FirstOrDefault(x => x.Name == key); }
    }
    [XmlIgnore]
    public QuantilCollection List { get { return m_Results; } }

    public void Repair()
    {
      m_Results.Repair();
      m_Extras.Repair();
      m_Destiny.Repair();
    }

  }
}
