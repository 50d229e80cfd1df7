/*
 * A second loader variant and the lookup object it installs. YModuleLoader collects switches and
 * enum entries like XModuleLoader, but it files every enum-class attribute, node attributes
 * included, as an enum entry. SetLoader registers a YLoadedModules over this loader. That object
 * turns the top-level modules' switches into a case-insensitive lookup by name and binds AppSwitch
 * objects to marked static members.
 */
namespace AppBuilder.Facility {
  using System ;
  using System.Collections.Generic ;
  using System.Linq ;
  using System.Reflection ;
  using Evdavik ;
  using Evdavik.GlobalRes ;
  using Evdavik.Infrastructure.Attributes ;

  public class YModuleLoader : Evdavik.GlobalRes.ModuleLoader {

    protected override XDLL CreateDLL ( string name ) => new DLL ( name ) ;

    protected override void CheckClass ( XDLL dll, Type t ) {
      var dll2 = (DLL) dll ;

      foreach ( PropertyInfo property in t.GetProperties (BindingFlags.Public | BindingFlags.Static) ) {
        foreach ( ExternalSwitchAttribute attribute in property.GetCustomAttributes ( typeof ( ExternalSwitchAttribute ), false ).Cast <ExternalSwitchAttribute> () ) {
          dll2.AddSwitch ( new FacilitySwitch ( t.Assembly, attribute, property ) ) ;
          }
        }

      foreach ( FieldInfo field in t.GetFields (BindingFlags.Public | BindingFlags.Static) ) {
        foreach ( ExternalSwitchAttribute attribute in field.GetCustomAttributes ( typeof ( ExternalSwitchAttribute ), false ) ) {
          dll2.AddSwitch ( new FacilitySwitch ( t.Assembly, attribute, field ) ) ;
          }
        }

      // With no node branch here, a NodeAttribute becomes an ordinary enum entry and no
      // FacilityNode is made.
      foreach ( EnumClassAttribute attribute in t.GetCustomAttributes ( typeof ( EnumClassAttribute ), false ) ) {
        dll2 [ attribute.EnumName ].Add ( new AppEnum ( attribute.Name, t, attribute.Description, attribute ) ) ;
        }
      }

    public override void SetLoader () { Central.Instance.Set < ILoadedModules > ( AppSetup.LoadedModules, new YLoadedModules ( this ) ) ; }

    }

  public class YLoadedModules : LoadedModules {

    public YLoadedModules ( YModuleLoader loader ) : base ( loader ) { }

    public IReadOnlyDictionary < string, FacilitySwitch > GetSwitches () {
      if ( loader == null ) { throw new InvalidOperationException ( "AppSetup.Loader not set" ) ; }

      var switches = new List < FacilitySwitch > () ;

      // Top-level modules that are not DLL instances are skipped.
      foreach ( DLL dll in loader.toplevelmodules.OfType <DLL> () ) { dll.GetSwitches ( switches ) ; }

      // Names that differ only in case, such as App.Mode and app.mode, count as the same switch.
      var dict = new Dictionary < string, FacilitySwitch > ( StringComparer.OrdinalIgnoreCase ) ;

      foreach ( FacilitySwitch fs in switches ) {
        // The first switch seen keeps the name, and each later one is reported in a message box
        // and dropped. This also removes copies that come from a dependency shared by several
        // top-level modules.
        if ( dict.ContainsKey ( fs.Name ) ) {
          Message.Box ( "Doppelter Eintrag für Switch: " + fs.Name ) ;
          continue ;
          }

        dict.Add ( fs.Name, fs ) ;
        }

      return dict ;
      }

    public static void EarlyBinding ( FacilitySwitch fswitch, AppSwitch aswitch ) { aswitch.Apply ( fswitch.member ) ; }

    public static void EarlyBinding ( Type containingClass, string membername, AppSwitch aswitch ) {
      if ( aswitch == null ) { throw new ArgumentNullException ( membername + "/aswitch" ) ; }

      MemberInfo [] mis ;

      // The search starts at containingClass and climbs base classes. It stops at the first class
      // with a match, or once the next base is object, which is never searched itself. For
      // example, a static Level declared on Base and requested through Derived is found on the
      // second pass.
      do {
        mis             = containingClass.GetMember ( membername, MemberTypes.Field | MemberTypes.Property, BindingFlags.Public | BindingFlags.Static ) ;
        containingClass = containingClass.BaseType ;
        }
      while ( mis.Length == 0 && containingClass != typeof ( object ) ) ;

      // Zero matches after the climb throws, and so does more than one.
      if ( mis.Length != 1 ) { throw new InvalidOperationException ( "Membername " + membername + " not found, or not unique" ) ; }

      MemberInfo memberInfo = mis [0] ;

      // The ExternalSwitch marker must be declared on the member itself; inherited attributes do
      // not count.
      if ( ! memberInfo.GetCustomAttributes ( typeof ( ExternalSwitchAttribute ), false ).Any () ) { throw new InvalidOperationException ( "Membername " + membername + " not marked as ExternalSwitch" ) ; }

      aswitch.Apply ( memberInfo ) ;
      }

    }

  }
