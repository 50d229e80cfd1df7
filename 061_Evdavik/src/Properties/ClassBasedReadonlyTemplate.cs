/*
 * Produces read-only copies of property providers. A new instance is created through the base
 * class, and its writable public fields and properties are then filled, by reflection, from the
 * same-named value templates of a source provider. CreateProvider is rejected, so
 * CreateReadonlyCopy is the way in.
 */
using System;

namespace Evdavik.Properties
{
    public class ClassBasedReadonlyTemplate : ClassBasedTemplate, ITemplateWrapper
    {
        public ClassBasedReadonlyTemplate(Type targetType)
            : base(targetType, true, false)
        {

        }

        /// <summary>
        /// Members that keep their current value are read-only fields, constants, properties
        /// without a setter, and members with no same-named template in the source.
        /// </summary>
        public static void CopyWhatPossible(PropertyProvider source, PropertyProvider target)
        {
            foreach (var member in target.GetType().GetMembers(System.Reflection.BindingFlags.Public |
                System.Reflection.BindingFlags.Instance))
            {
                switch (member.MemberType)
                {
                    case System.Reflection.MemberTypes.Field:
                        var field = (System.Reflection.FieldInfo)member;
                        if (field.IsInitOnly || field.IsLiteral)
                            continue;
                        var fieldSrcTmplt = source.Template.GetTemplate(field.Name);
                        if (fieldSrcTmplt != null)
                            field.SetValue(target, fieldSrcTmplt.get_Value(source));
                        break;
                    case System.Reflection.MemberTypes.Property:
                        var prop = (System.Reflection.PropertyInfo)member;
                        if (!prop.CanWrite)
                            continue;
                        var propSrcTmplt = source.Template.GetTemplate(prop.Name);
                        if (propSrcTmplt != null)
                            prop.SetValue(target, propSrcTmplt.get_Value(source), null);

                        break;
                    default:
                        continue;
                }
            }
        }

        /// <summary>
        /// Always throws, so providers from this template only come from CreateReadonlyCopy.
        /// </summary>
        public override PropertyProvider CreateProvider(bool bInitializeDefault)
        {
            throw new NotSupportedException("CreateProvider is not implemented, use CreateReadonlyCopyOf instead");
        }

        public PropertyProvider CreateReadonlyCopy(PropertyProvider source)
        {
            var target = base.CreateProvider(false);
            // The type must match exactly, so an instance of a subclass of ProviderType is
            // rejected as well.
            if (target.GetType() != ProviderType)
                throw new InvalidOperationException("target not of type " + ProviderType.FullName);
            CopyWhatPossible(source, target);
            return target;
        }




        /// <summary>
        /// Always true for this wrapper.
        /// </summary>
        public bool IsReadonly => true;
    }
}
