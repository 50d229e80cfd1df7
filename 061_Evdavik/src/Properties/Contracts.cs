using System;
using System.Collections.Generic;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    /// <summary>A named position (property) of a template, with its registered ID.</summary>
    public interface IPosition
    {
        string Name { get; }
        IDType<Prop> ID { get; set; }
    }

    /// <summary>A position whose value has type T.</summary>
    public interface IPosition<T> : IPosition
    {
    }

    /// <summary>Untyped read/write access to one property of providers.</summary>
    public interface IPropertyAccessor : IPosition
    {
        bool Writeable { get; }
        object get_Value(PropertyProvider provider);
        void set_Value(PropertyProvider provider, object value);
        void CopyValue(PropertyProvider source, PropertyProvider target);
    }

    public interface IPropertyAccessor<T> : IPropertyAccessor, IPosition<T>
    {
        T this[PropertyProvider provider] { get; set; }
    }

    /// <summary>Typed accessor of a value that is computed (e.g. by a method); writing it is not supported.</summary>
    public interface IReadOnlyAccessor<T> : IPropertyAccessor<T>
    {
    }

    /// <summary>Read-only view of a template: its properties and accessors by name or ID.</summary>
    public interface IReadonlyTemplate
    {
        string Name { get; }
        Type ProviderType { get; }
        IReadonlyTemplate SourceTemplate { get; }
        IEnumerable<PropertyValueTemplate> GetTemplates();
        bool HasTemplate(string key);
        bool HasTemplate(IDType<Prop> key);
        PropertyValueTemplate GetTemplate(string key);
        PropertyValueTemplate GetTemplate(IDType<Prop> key);
        PropertyValueTemplate GetSafeTemplate(string key);
        PropertyValueTemplate GetSafeTemplate(IDType<Prop> key);
        IReadonlyAttributed<Prop> GetAttributes(string key);
        IReadonlyAttributed<Prop> GetAttributes(IDType<Prop> key);
        IPropertyAccessor AccessorOf(string key);
        IPropertyAccessor<T> AccessorOf<T>(string key);
        IPropertyAccessor AccessorOf(IDType<Prop> key);
        IPropertyAccessor<T> AccessorOf<T>(IDType<Prop> key);
        IPropertyAccessor SafeAccessorOf(string key);
        IPropertyAccessor<T> SafeAccessorOf<T>(string key);
        IPropertyAccessor SafeAccessorOf(IDType<Prop> key);
        IPropertyAccessor<T> SafeAccessorOf<T>(IDType<Prop> key);
        IPropertyAccessor SafeWriteableAccessorOf(string key);
        IPropertyAccessor<T> SafeWriteableAccessorOf<T>(string key);
        IPropertyAccessor SafeWriteableAccessorOf(IDType<Prop> key);
        IPropertyAccessor<T> SafeWriteableAccessorOf<T>(IDType<Prop> key);
    }

    /// <summary>Template whose members can be called (read and written) by name.</summary>
    public interface ICallMethod : IReadonlyTemplate
    {
        CompiledMemberType MemberType(string key);
    }

    public interface IStandardCasing
    {
        string CorrectCasing(string key);
    }

    /// <summary>Creates providers, e.g. as copies of another provider.</summary>
    public interface IPropertyProviderCreator
    {
        PropertyProvider CreateCopy(PropertyProvider source);
        PropertyProvider CreateProvider(bool bInitializeDefault);
    }

    /// <summary>Computed property value of a provider.</summary>
    public interface IComplexPropertySource
    {
        double GetValue(PropertyProvider p);
        void Initialize(ProviderTemplate t);
    }

    public interface IComplexPropertyCreator
    {
        IComplexPropertySource CreateProperty(object custom);
        bool IsIndependent { get; }
    }

    /// <summary>Backup of the cached members of a generated provider.</summary>
    public interface ICache
    {
        void SaveToCache(PropertyProvider provider);
        void RestoreFromCache(PropertyProvider provider);
    }

    public interface ITemplateModifier
    {
        void Modify(PropertyTemplate template);
    }

    public interface ITemplateModifierSet
    {
        void Add(string keyword, params ITemplateModifier[] modifier);
        void Add(Func<string, bool> filter, params ITemplateModifier[] modifier);
        void Apply(string keyword, PropertyTemplate template);
    }

    /// <summary>Property stored in the provider's storage array.</summary>
    public interface IStorableProperty
    {
        StorageIndex StorageIndex { get; set; }
        object CreateDefaultData();
    }

    public interface IProviderReference
    {
        PropertyProvider Provider { get; }
    }

    public interface IMul
    {
        void Mul(PropertyProvider pp, double factor);
        void Mul(PropertyProvider pp, double factor, int precision);
    }

    public interface IAdd
    {
        void Add(PropertyProvider pp, double value);
    }

    /// <summary>Multiplication of a set of properties by a factor.</summary>
    public interface IMultiply
    {
        void ChangeTemplate(IReadonlyTemplate newTarget);
        void CopyMultiply(PropertyProvider source, double factor, PropertyProvider dest);
        void CopyMultiplyFast(PropertyProvider source, double factor, PropertyProvider dest);
        string[] EffectedItems();
        void SelfMultiply(PropertyProvider source, double factor);
        IMul GetMul();
    }

    /// <summary>Lock of a group of members of a generated provider.</summary>
    public interface ILockable
    {
        void Lock(PropertyProvider provider);
        void Unlock(PropertyProvider provider);
    }

    public enum DebugAccessStyle { Read, Write }

    /// <summary>Provider that reports each access to its members (debug builds of templates).</summary>
    public interface IDebugNotify
    {
        event PropertyAccessDelegate NotifyPropertyAccess;
    }

    /// <summary>A step that claims the positions it reads or writes.</summary>
    public interface IExecutive
    {
        ushort Rank { get; }
        void Claim(EffectedPositions ep);
    }
}

namespace Evdavik.Properties
{
    /// <summary>Values of the previous period of a provider.</summary>
    public interface IPrevious
    {
        T GetValue<T>(string key);
        bool IsNull { get; }
    }

    /// <summary>Previous-period values fixed at creation.</summary>
    public interface IConstPrevious : IPrevious
    {
    }

    /// <summary>Previous period that can also be read by registered ID.</summary>
    public interface ISmartPrevious : IPrevious
    {
        T GetValue<T>(IDType<Prop> key);
    }

    /// <summary>Provider that knows its previous period.</summary>
    public interface IPreviousProvider
    {
        IPrevious Previous { get; set; }
    }

    public interface IConstPreviousProvider
    {
        IPrevious ConstPrevious { get; }
    }

    /// <summary>Generated fast copy between providers.</summary>
    public interface ICopyFrom
    {
        bool CanFastCopy(Type source);
        void CopyFrom(PropertyProvider source);
        void CopyDoubleFrom(PropertyProvider source);
        /// <summary>Registers the copier used for sources of that template (the generated CopyFrom region implements it).</summary>
        void InitializeCopy(ProviderTemplate Template, bool bSave);
    }

    /// <summary>Generated summation of the summable members of providers.</summary>
    public interface IAddFrom
    {
        void Add(PropertyProvider source);
        void InitialSum(PropertyProvider source);
        void ClearSum();
    }

    public interface IAddFactorizedFrom : IAddFrom
    {
        void Add(PropertyProvider source, double _factor);
        void InitialSum(PropertyProvider source, double _factor);
    }
}
