/*
 * Immutable record of one node switch member, as gathered by FacilityNode. It stores the member's
 * name, type, description and enum class, the allowed enum options (null when none are declared)
 * and every attribute on the member.
 */
namespace AppBuilder.Facility {
  using System ;

  public class FacilityNodeSwitch {

    public Type MemberType { get ; }

    public string name { get ; }

    public string description { get ; }

    public string EnumClass { get ; }

    public string [] EnumItems { get ; }

    public object [] Attributes { get ; }

    public FacilityNodeSwitch ( string name, Type MemberType, string description, string EnumClass, string [] enumItems, object [] attributes ) {
      this.name        = name ;
      this.MemberType  = MemberType ;
      this.description = description ;
      this.EnumClass   = EnumClass ;
      Attributes       = attributes ;
      EnumItems        = enumItems ;
      }

    }

  }
