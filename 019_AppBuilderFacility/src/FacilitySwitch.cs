/*
 * Describes one static field or property marked as an external switch. The constructor rejects
 * null arguments, records the member's type and reads the member's value through a freshly built
 * AppSwitch, storing it as DefaultValue. Name and Category prefer explicit values from the
 * attribute. Otherwise Name falls back to the class and member names, and Category falls back to
 * the assembly.
 */
namespace AppBuilder.Facility {
  using System ;
  using System.Reflection ;
  using Evdavik.GlobalRes ;
  using Evdavik.Infrastructure.Attributes ;

  public class FacilitySwitch {

    public Assembly                     assembly { get ; }

    public ExternalSwitchAttribute externalswitch { get ; }

    public MemberInfo                       member { get ; }

    public string DefaultValue { get ; }

    public Type SwitchType { get ; }

    public FacilitySwitch ( Assembly assembly, ExternalSwitchAttribute esa, MemberInfo info ) {
      this.assembly       = assembly       ?? throw new ArgumentNullException ("assembly") ;
      this.externalswitch = esa            ?? throw new ArgumentNullException ("esa") ;
      this.member         = info           ?? throw new ArgumentNullException ("info") ;

      // The value is captured once, at construction, and DefaultValue does not follow later reads.
      DefaultValue = ( (Switch) AppSwitch ).MemberValue ;

      // Any member that is neither a field nor a property leaves SwitchType null.
      switch ( info ) {
        case FieldInfo f:
          SwitchType = f.FieldType ;
          break ;

        case PropertyInfo p:
          SwitchType = p.PropertyType ;
          break ;
        }
      }

    public string [] EnumOptions => member.GetCustomAttribute < EnumArrayAttribute > ( false )?.AvailableOptions ;

    public override string ToString () { return GetType ().Name + ":" + Name ; }

    public string Category {
      get {
        if ( string.IsNullOrEmpty ( externalswitch.Category ) ) {
          var attrlist = assembly.GetCustomAttributes ( typeof ( DefaultCategoryAttribute ), false ) ;

          if ( attrlist.Length == 1 ) { return ( (DefaultCategoryAttribute) attrlist [0] ).Name ; }

          return assembly.GetName ().Name ;
          }

        return externalswitch.Category ;
        }
      }

    private AppSwitch AppSwitch {
      get {
        // Each read builds a new AppSwitch addressed by assembly name, class full name and member
        // name, and then fills it by reading the member.
        var aswitch = new AppSwitch { AssemblyName = assembly.GetName ().Name, ClassName = member.ReflectedType.FullName } ;
        ( (Switch) aswitch ).MemberName = member.Name ;
        aswitch.Read ( new TypeReader () ) ;
        return aswitch ;
        }
      }

    public string Name {
      get {
        if ( ! string.IsNullOrEmpty ( externalswitch.ExplicitFullName ) ) { return externalswitch.ExplicitFullName ; }

        // For example, member Timeout on class App.Config gives "App.Config.Timeout".
        // YLoadedModules.GetSwitches uses this name as its key.
        return member.ReflectedType.FullName + "." + member.Name ;
        }
      }

    }

  }
