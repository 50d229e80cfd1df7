/*
 * Records one value found while walking an object graph. It keeps the value's dotted path, its
 * declared type and the value itself, and optionally the reflected member and the object that
 * holds it, so the value can be written back later. SetValue picks the write target from the
 * container: an array slot when the container is an ArrayContainer, otherwise a writable field or
 * property on the container.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Diagnostics;
namespace Evdavik.Algebra
{
	[DebuggerDisplay("Item {path} {TypeString} {value}")]
	public class AnalyzedItem
	{
		public AnalyzedItem(string rootpath,string itemname,MemberInfo mi,object value,object ContainerElement)
		{
			// Joins with "." as separator, so rootpath "a" and itemname "b" give "a.b". A null
			// rootpath counts as empty and gives ".b".
			path=string.Join(".",rootpath,itemname);
			MemberInfo=mi;
			// DataType stays null when mi is neither a field nor a property.
			if(mi is FieldInfo)
			{
				DataType=(mi as FieldInfo).FieldType;
			} else if (mi is PropertyInfo)
			{
				DataType=(mi as PropertyInfo).PropertyType;
			}
			this.value=value;
			Container=ContainerElement;
		}

		public AnalyzedItem(string rootpath,string itemname,MemberInfo mi,Type dataType,object value,object ContainerElement)
		{
			path=string.Join(".",rootpath,itemname);
			MemberInfo=mi;
			DataType=dataType;
			this.value=value;
			Container=ContainerElement;
		}

		public AnalyzedItem(string rootpath, string itemname, Type dataType, object value)
		{
			path = string.Join(".", rootpath, itemname);
			DataType = dataType;
			this.value = value;
		}
		public AnalyzedItem(string itemname, Type dataType, object value)
		{
			path = itemname;
			DataType = dataType;
			this.value = value;
		}
		public override string ToString()
		{
			return string.Format("{0} {1} {2}",path,TypeString,value ?? "<null>");
		}
		public string path {get;private set;}
		public Type DataType {get; private set;}
		/// <summary>
		/// Runtime type of the value, falling back to the declared type when the value is null.
		/// </summary>
		public Type ActualType {get{return value==null ? DataType : value.GetType();}}
		public object value {get;private set;}
		public MemberInfo MemberInfo {get;private set;}
		public object Container {get; private set;}
		/// <summary>
		/// Shows only the declared type when it matches the runtime type or the value is null,
		/// otherwise "Declared[Runtime]", for example "System.Object[System.Int32]".
		/// </summary>
		private string TypeString {get{
				return ((value==null || DataType==value.GetType())?DataType.ToString()
				        			:string.Format("{0}[{1}]",DataType,value.GetType()));}}
		/// <summary>
		/// Returns true only when a write actually happened. Items built by the last two
		/// constructors have no Container or MemberInfo, so for them this always returns false.
		/// </summary>
		public bool SetValue(object targetValue)
		{
		    // For an array container the MemberInfo is ignored and the slot at nIndex is
		    // overwritten.
		    var ai = this.Container as AnalyzeObject.ArrayContainer;
		    if (ai != null)
		    {
		        if (ai.ArrayItem != null)
		        {
		            ai.ArrayItem[ai.nIndex] = targetValue;
		            return true;
		        }
		    }
		    else
		    {
		        var pi = MemberInfo as FieldInfo;
		        if (pi != null)
		        {
		            // Readonly fields and properties without a setter are reported as not writable
		            // (false) rather than throwing.
		            if (!pi.IsInitOnly)
		            {
		                pi.SetValue(Container, targetValue);
		                return true;
		            }
		        }
		        else
		        {
		            var p = MemberInfo as PropertyInfo;
		            if (p != null)
		            {
		                if (p.CanWrite)
		                {
		                    p.SetValue(Container, targetValue);
		                    return true;
		                }
		            }
		        }
		    }
		    return false;
		}
	}
}
