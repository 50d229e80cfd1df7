/*
 * Describes one node type found by reflection: its assembly, its node attribute and the members
 * marked as node switches. The constructor scans public instance fields first and then properties
 * that are both readable and writable, so switches keeps that order. Category falls back from the
 * attribute to the assembly's default category and then to the assembly name.
 */
namespace AppBuilder.Facility {
  using System ;
  using System.Collections.Generic ;
  using System.Reflection ;
  using Evdavik.Infrastructure.Attributes ;

  public class FacilityNode {

    public Assembly assembly { get ; }

    public NodeAttribute node { get ; }

    public Type type { get ; }

    public List < FacilityNodeSwitch > switches { get ; }

    public FacilityNode ( Assembly assembly, NodeAttribute na, Type t ) {
      this.assembly = assembly ;
      this.node     = na ;
      this.type     = t ;

      switches = new List < FacilityNodeSwitch > () ;

      foreach ( FieldInfo field in t.GetFields (BindingFlags.Public | BindingFlags.Instance) ) {
        // Only attributes declared directly on the member are considered here, while the attribute
        // list passed on includes inherited ones.
        var attr = field.GetCustomAttribute < NodeSwitchAttribute > ( false ) ;

        if ( attr != null ) {
          // The options stay null when the member carries no EnumArrayAttribute.
          var ns = new FacilityNodeSwitch ( field.Name, field.FieldType, attr.Description, attr.EnumClass, field.GetCustomAttribute < EnumArrayAttribute > ( false )?.AvailableOptions, field.GetCustomAttributes ( true ) ) ;
          switches.Add (ns) ;
          }
        }

      foreach ( PropertyInfo prop in t.GetProperties (BindingFlags.Public | BindingFlags.Instance) ) {
        if ( ! prop.CanRead || ! prop.CanWrite ) { continue ; }

        var attr = prop.GetCustomAttribute < NodeSwitchAttribute > ( false ) ;

        if ( attr != null ) {
          var ns = new FacilityNodeSwitch ( prop.Name, prop.PropertyType, attr.Description, attr.EnumClass, prop.GetCustomAttribute < EnumArrayAttribute > ( false )?.AvailableOptions, prop.GetCustomAttributes ( true ) ) ;
          switches.Add (ns) ;
          }
        }
      }

    public string Category {
      get {
        if ( string.IsNullOrEmpty ( node.Category ) ) {
          var attrlist = assembly.GetCustomAttributes ( typeof ( DefaultCategoryAttribute ), false ) ;

          // Exactly one default-category attribute is required; with none, or with more than one,
          // the assembly's simple name is used.
          if ( attrlist.Length == 1 ) { return ( (DefaultCategoryAttribute) attrlist [0] ).Name ; }

          return assembly.GetName ().Name ;
          }

        return node.Category ;
        }
      }

    public string NodeType {
      get {
        // The name is read through the EnumClassAttribute view of the node attribute.
        return ( (EnumClassAttribute) node ).Name ;
        }
      }

    }

  }
