/*
 * Loads a set of modules from a codebase and exposes the switches, nodes and enum entries
 * collected across the top-level modules. Setting codebase discards the per-module statistics, so
 * Load must run again before DLLStatistics reports anything. Switches, Nodes and Enums read
 * Modules and return nothing while no load has succeeded.
 */
namespace AppBuilder.Facility {

  using System ;
  using System.Collections.Generic ;
  using System.Linq ;
  using System.Xml.Serialization ;
  using Evdavik.GlobalRes ;

  public class Facility {

    private string[] m_codebase = null ;

    private DLL[] m_modules ;

    private DLL[] m_dlls = null ;

    [XmlIgnore]
    public DLL[] Modules => m_modules ;

    [XmlIgnore]
    public List < string > DLLStatistics {
      get {
        if ( m_dlls == null ) { return new List < string > () ; }

        // The index n comes first in the text. For example, the third module with 4 report
        // entries, 2 switches and 5 nodes gives "2:4 Reports, 2 Switches 5 Nodes in " followed by
        // its name.
        return m_dlls.Select ( (d, n) => string.Format ( "{4}:{1} Reports, {2} Switches {3} Nodes in {0}", d.name, d ["report"].Count, d.SwitchCount, d.NodeCount, n ) ).ToList () ;
        }
      }

    [XmlIgnore]
    public string[] codebase {
      get => m_codebase ;
      set {
        m_codebase = value ;
        m_dlls  = null ;
        }
      }

    public bool Load () {
      var mdll = new XModuleLoader () ;

      // On failure both arrays keep whatever they held before.
      if ( !mdll.Load ( m_codebase ) ) { return false ; }

      // Only the top-level modules feed Switches, Nodes and Enums; the full module list is kept
      // for DLLStatistics.
      m_modules = mdll.toplevelmodules.Cast <DLL> ().ToArray () ;

      m_dlls = mdll.modules.Cast <DLL> ().ToArray () ;
      return true ;
      }

    public IEnumerable < FacilitySwitch > Switches {
      get {
        var res = new List < FacilitySwitch > () ;

        if ( Modules != null ) { foreach ( var dll in Modules ) { dll.GetSwitches (res) ; } }

        return res ;
        }
      }

    public IEnumerable < FacilityNode > Nodes {
      get {
        var res = new List < FacilityNode > () ;

        if ( Modules != null ) { foreach ( var dll in Modules ) { dll.GetNodes (res) ; } }

        return res ;
        }
      }

    public IEnumerable < KeyValuePair < string, AppEnum [] > > Enums {
      get {
        var names = new HashSet < string > () ;

        if ( Modules != null ) { foreach ( DLL dll in Modules ) { dll.GetEnumKeys (names) ; } }

        // Names are first gathered into a set so that each enum name is yielded once, and then
        // every top-level module adds its entries for that name. The body runs lazily, each time
        // the result is enumerated.
        foreach ( string name in names ) {
          var enumc = new List < AppEnum > () ;

          if ( Modules != null ) { foreach ( var dll in Modules ) { dll.GetEnum ( name, enumc ) ; } }

          yield return new KeyValuePair < string, AppEnum [] > ( name, enumc.ToArray () ) ;
          }
        }
      }

    }

  }
