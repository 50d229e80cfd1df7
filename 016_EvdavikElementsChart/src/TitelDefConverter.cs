/*
 * Lets a TitelDef expand in the property grid, show as its text, and be written by the forms
 * designer as a call to its (string, Font) constructor with the current Text and Font. Any other
 * value or target type falls back to the base converter.
 */
using System; 
using System.Drawing;
using System.Windows.Forms; 
using System.ComponentModel;    
using System.ComponentModel.Design.Serialization; 
using System.Reflection; 
using System.Globalization; 
using System.Security.Permissions; 
namespace Evdavik.Elements.Chart  
{ 
        internal class TitelDefConverter : ExpandableObjectConverter   
        { 
            public override bool CanConvertTo(ITypeDescriptorContext context, Type destType)  
            {     
                if (destType == typeof(string) || destType == typeof(InstanceDescriptor))
                    return true;
                return base.CanConvertTo(context, destType); 
            } 
             
            /// <summary> 
            /// Forms designer code serializer 
            /// </summary> 
            public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture,object value, Type destType)
            { 

                TitelDef t = (value as TitelDef);
                if (t != null) 
                { 
           
                    if (destType == typeof(InstanceDescriptor)) 
                        return new InstanceDescriptor(typeof (TitelDef).GetConstructor(new Type[] {typeof (string), typeof (Font)}), new object[] {t.Text, t.Font});
                    if (destType == typeof(string)) 
                        return t.Text;
                } 
                return base.ConvertTo(context, culture, value, destType); 
            } 
        } 
}
