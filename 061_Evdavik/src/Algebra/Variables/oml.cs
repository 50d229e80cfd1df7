/*
 * Turns public members of a type into ValueMember wrappers and builds expression functions from
 * them. ObjectMemberList keeps fields, parameterless methods and properties of value or string
 * type. It skips members marked with MakroIgnore and getters already covered by their property,
 * and it applies the rename and access attributes. FieldValue reads and writes through reflection,
 * while MethodValue invokes the method and refuses writes. The FunctionList overloads wrap each
 * member as a scalar variable over one object, or as an array variable over an object array
 * together with a PredefinedIntValue.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public abstract class ValueMember
    {
        /// <summary>
        /// Holds the original name after a rename; otherwise it stays unset.
        /// </summary>
        public string internalname;
        public string name;
        public bool read;
        public Type type;
        public bool write;
        protected ValueMember()
        {
        }

        public abstract object GetValue(object o);

        public void ApplyAttributes(MemberInfo m)
        {
            // A rename moves the reflected name to internalname first, so name then carries the
            // exposed name.
            object[] att = m.GetCustomAttributes(typeof (MakroRenameAttribute), true);
            if (att != null && att.Length != 0)
            {
                internalname = name;
                name = ((MakroRenameAttribute) att[0]).name;
            }
            att = m.GetCustomAttributes(typeof (MakroAccessAttribute), true);
            if (att != null && att.Length != 0)
            {
                // user can only restrict access
                read &= ((MakroAccessAttribute) att[0]).read;
                write &= ((MakroAccessAttribute) att[0]).write;
            }
        }

        public override string ToString()
        {
            // For example, a writable double field prints as "name Double (read/write)".
            return String.Format("{0} {1} ({2})", name, type.Name,
                (read && write) ? "read/write" : (read) ? "read only" : (write) ? "write only" : "no acesss");
        }

        public bool IsReadonly
        {
            get { return read&!write; }
        }

        public abstract void SetValue(object o, object value);
    }

    public class FieldValue : ValueMember
    {
        protected readonly FieldInfo finfo;

        /// <summary>
        /// Fields start readable and writable; attributes can only narrow this.
        /// </summary>
        public FieldValue(FieldInfo f)
        {
            name = f.Name;
            type = f.FieldType;
            read = true;
            write = true;
            finfo = f; 
        }

        public override object GetValue(object o)
        {
            return finfo.GetValue(o);
        }

        public override void SetValue(object o, object value)
        {
            finfo.SetValue(o, value);
        }

    }

    public class MethodValue : ValueMember
    {
        protected readonly MethodInfo minfo;

        /// <summary>
        /// Methods start read-only, and SetValue throws.
        /// </summary>
        public MethodValue(MethodInfo m)
        {
            name = m.Name;
            type = m.ReturnType;
            read = true;
            write = false;
            minfo = m; 
        }

        public override object GetValue(object o)
        {
            return minfo.Invoke(o, null);
        }
        public override void SetValue(object o, object value)
        {
            throw new InvalidOperationException("cannot write method value");
        }
    }

    public static class OML
    {
        public static Function[] FunctionList(object obj)
        {
            // Members come from obj's runtime type, declared ones only, not inherited.
            ValueMember[] om = ObjectMemberList(obj.GetType(), false);
            Function[] list = new Function[om.Length];
            for (int i = 0; i < om.Length; i++)
                list[i] = new VariableFunction(new ObjectValue(om[i], obj), Function.FunctionStyle.noprecompute);
            return list;
        }


        public static Function[] FunctionList(object[] obj, Type membertype, PredefinedIntValue t)
        {
            ValueMember[] om = ObjectMemberList(membertype, false);
            Function[] list = new Function[om.Length];
            for (int i = 0; i < om.Length; i++)
                list[i] = new ArrayVariableFunction(new ArrayObjectValue(om[i], obj, t), Function.FunctionStyle.noprecompute);
            return list;
        }

        public static ValueMember[] ObjectMemberList(Type type, bool inherit)
        {
            List<ValueMember> list = new List<ValueMember>();
            MemberInfo[] mi = type.GetMembers(
                BindingFlags.Public | (inherit ? 0 : BindingFlags.DeclaredOnly) | BindingFlags.Instance | BindingFlags.InvokeMethod | BindingFlags.GetField | BindingFlags.GetProperty); // each getter-method of property is included
            // An empty member set yields null rather than an empty array.
            if (mi == null || mi.Length == 0) return null;
            for (int i = 0; i < mi.Length; i++)
            {
                object[] att = mi[i].GetCustomAttributes(typeof(MakroIgnoreAttribute), true);
                if (att == null || att.Length == 0)
                {
                    switch (mi[i].MemberType)
                    {
                        case MemberTypes.Field:
                            // Only value-type or string fields are kept.
                            if (!((FieldInfo)mi[i]).FieldType.IsValueType & ((FieldInfo)mi[i]).FieldType != typeof(string))
                                continue;
                            list.Add(new FieldValue((FieldInfo)mi[i]));
                            list[list.Count-1].ApplyAttributes(mi[i]);
                            break;
                        case MemberTypes.Method:
                            // Methods need no parameters and a value-type or string return type.
                            if (((MethodInfo)mi[i]).GetParameters().Length != 0 || (!((MethodInfo)mi[i]).ReturnType.IsValueType & ((MethodInfo)mi[i]).ReturnType != typeof(string)))
                                continue;
                            // Taking at most four characters keeps short names from throwing. A
                            // get_ method is skipped when a property of the remaining name exists,
                            // for example get_Count alongside Count, because the property entry
                            // covers it.
                            if (mi[i].Name.Substring(0, Math.Min(mi[i].Name.Length, 4)) == "get_" && type.GetProperty(mi[i].Name.Substring(4)) != null) 
                                continue;
                            list.Add(new MethodValue((MethodInfo)mi[i]));
                            list[list.Count - 1].ApplyAttributes(mi[i]);
                            break;
                        case MemberTypes.Property:
                            // Properties use the same type filter and are wrapped in
                            // ValueProperty.
                            if (((PropertyInfo)mi[i]).PropertyType.IsValueType || ((PropertyInfo)mi[i]).PropertyType == typeof(string))
                            {
                                list.Add(new ValueProperty((PropertyInfo)mi[i]));
                                list[list.Count - 1].ApplyAttributes(mi[i]);
                            }
                            break;
                    }
                }
            }
            return list.ToArray();
        }

    }
}
