/*
 * Abstract base for property templates backed by a reflected member, where subclasses supply the
 * member and how its value is read from an object.
 */
using System;
using System.Reflection;
using System.CodeDom;
using CD = System.CodeDom.Compiler.CodeDomProvider;
using System.Reflection.Emit;


     
using System.CodeDom.Compiler;


namespace Evdavik.Properties
{
public abstract class PropertyMemberTemplate:PropertyValueTemplate
{
  public abstract MemberInfo MemberInfo{get;}
  
   public abstract Object GetValue(Object obj);
          				
   protected PropertyMemberTemplate(String name,String xmlname):base(name,xmlname)
   {
   }
   						  					 						       						   
   public override Object get_Value(PropertyProvider provider)
   {
       // The provider itself is the object the member's value is read from.
       return GetValue(provider);
   }
   						         						        						       						       						        						
}
}
