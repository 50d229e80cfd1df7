/*
 * Holds the switches and nodes found in one loaded module and hands them out together with those
 * of its direct dependencies. Those dependencies must themselves be DLL instances for the casts to
 * succeed.
 */
namespace AppBuilder.Facility {
  using System.Collections.Generic ;
  using System.Linq ;
  using Evdavik.GlobalRes ;

  public class DLL : XDLL {

    private readonly List < FacilitySwitch > switches = null ;
    private readonly List < FacilityNode >   nodes    = null ;

    public DLL ( string name ) : base (name) {
      switches = new List < FacilitySwitch > () ;
      nodes    = new List < FacilityNode > () ;
      }

    public int SwitchCount {
      get { return switches.Count ; }
      }

    public int NodeCount {
      get { return nodes.Count ; }
      }

    public void AddSwitch ( FacilitySwitch ss ) { switches.Add (ss) ; }

    public void AddNode ( FacilityNode dn ) { nodes.Add (dn) ; }

    public void GetSwitches ( List < FacilitySwitch > list ) {
      list.AddRange (switches) ;
      // Only one level is added here, since a dependency's own dependencies are not walked. A
      // dependency shared by two modules is appended once for each module that lists it.
      list.AddRange ( dependencies.Cast <DLL> ().SelectMany ( d => d.switches ) ) ;
      }

    public void GetNodes ( List < FacilityNode > list ) {
      list.AddRange (nodes) ;
      list.AddRange ( dependencies.Cast <DLL> ().SelectMany ( d => d.nodes ) ) ;
      }

    }

  }
