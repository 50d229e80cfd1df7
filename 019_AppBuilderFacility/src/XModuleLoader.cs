/*
 * Plugs into the module loader. Each created module is a DLL, and each inspected type adds to it.
 * Public static properties and fields with ExternalSwitch attributes become switches, node
 * attributes on the type become nodes, and its other enum-class attributes become enum entries.
 */
namespace AppBuilder.Facility {
  using System ;
  using System.Linq ;
  using System.Reflection ;
  using Evdavik.GlobalRes ;
  using Evdavik.Infrastructure.Attributes ;

  public class XModuleLoader : Evdavik.GlobalRes.ModuleLoader {

    protected override XDLL CreateDLL ( string name ) => new DLL ( name ) ;

    protected override void CheckClass ( XDLL dll, Type t ) {
      var dll2 = (DLL) dll ;

      foreach ( PropertyInfo property in t.GetProperties (BindingFlags.Public | BindingFlags.Static) ) {
        // A member with several ExternalSwitch attributes gets one switch per attribute.
        foreach ( ExternalSwitchAttribute attribute in property.GetCustomAttributes ( typeof ( ExternalSwitchAttribute ), false ).Cast <ExternalSwitchAttribute> () ) {
          dll2.AddSwitch ( new FacilitySwitch ( t.Assembly, attribute, property ) ) ;
          }
        }

      foreach ( FieldInfo field in t.GetFields (BindingFlags.Public | BindingFlags.Static) ) {
        foreach ( ExternalSwitchAttribute attribute in field.GetCustomAttributes ( typeof ( ExternalSwitchAttribute ), false ) ) {
          dll2.AddSwitch ( new FacilitySwitch ( t.Assembly, attribute, field ) ) ;
          }
        }

      foreach ( EnumClassAttribute attribute in t.GetCustomAttributes ( typeof ( EnumClassAttribute ), false ) ) {
        if ( attribute is NodeAttribute ) {
          dll2.AddNode ( new FacilityNode ( t.Assembly, (NodeAttribute) attribute, t ) ) ;
          continue ;
          }

        // Entries are grouped under the attribute's EnumName.
        dll2 [ attribute.EnumName ].Add ( new AppEnum ( attribute.Name, t, attribute.Description, attribute ) ) ;
        }
      }

    }

  }
