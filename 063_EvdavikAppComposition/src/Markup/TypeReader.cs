/*
 * Resolves a type by class name, optionally narrowed to an assembly, and then one public static
 * member on it. FindMember returns the member with an ErrorCode that says why a lookup failed.
 * Subclasses can override the two type-search hooks.
 */
using System;
using System.Reflection;
using Evdavik.Infrastructure.Attributes;
using System.Linq;

namespace Evdavik.AppComposition.Markup
{
    public class TypeReader
    {
        /// <summary>
        /// Scans the current domain's assemblies in the order they are returned, matching the class
        /// name while ignoring case, and returns the first hit or null.
        /// </summary>
        public static Type FindType(string classname)
        {
            return (from ass in AppDomain.CurrentDomain.GetAssemblies()
                    let t = ass.GetType(classname, false, true)
                    where t != null
                    select t).FirstOrDefault();
        }

        protected virtual Type LooseFindType(string classname)
        {
            return FindType(classname);
        }

        protected virtual Type FindType(string assemblyname, string classname)
        {
            var ass = (from x in AppDomain.CurrentDomain.GetAssemblies()
                       where x.GetName().Name.Equals(assemblyname, StringComparison.OrdinalIgnoreCase)
                       select x).FirstOrDefault();
            return ass?.GetType(classname, false, true);
        }

        /// <summary>
        /// With no assembly name, searches every assembly. Otherwise it tries the named assembly
        /// first, so a class missing from that assembly can still be found elsewhere.
        /// </summary>
        protected Type FullFindType(string assemblyname, string classname)
        {
            if (string.IsNullOrEmpty(assemblyname))
                return LooseFindType(classname);
            return FindType(assemblyname, classname) ?? LooseFindType(classname);
        }

        public enum ErrorCode
        { OK, TypeNotFound, MemberNotFound, MultipleMembers }
        public (MemberInfo, ErrorCode) FindMember(string assemblyname, string classname, string membername)
        {
            Type type = FullFindType(assemblyname, classname);
            if (type == null)
                return (null, ErrorCode.TypeNotFound);
            // Type names match ignoring case, but member names match exactly. Overloaded static
            // methods sharing one name give several entries and so return MultipleMembers.
            MemberInfo[] info = type.GetMember(membername, BindingFlags.Public | BindingFlags.Static);
            if (info == null)
                return (null, ErrorCode.MemberNotFound);
            switch (info.Length)
            {
                case 0:
                    return (null, ErrorCode.MemberNotFound);
                case 1:
                    return (info[0], ErrorCode.OK);
                default:
                    return (null, ErrorCode.MultipleMembers);
            }
        }
    }
}
