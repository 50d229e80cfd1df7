using System;
using System.Collections.Generic;
using Evdavik.Algebra.Attributes;
using Evdavik.Algebra.Formatter;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    /// <summary>Kind of class member a template compiles to.</summary>
    public enum CompiledMemberType { unknown, field, constant, method, variable, property }

    [Flags]
    public enum CompilerFlags
    {
        None = 0,
        Notify = 1 << 0,
        ObeyAttributes = 1 << 1,
        DataAsProperty = 1 << 2,
        ChangelessAsReadonly = 1 << 3,
        TryLocking = 1 << 4,
        UseDelegateCode = 1 << 5,
        UseIDTypeIfPossible = 1 << 6,
        CreateIDTypeIfPossible = 1 << 7,
        IncludeDebug = 1 << 8,
        CompileOptimized = 1 << 9,
        SaveSource = 1 << 10,
        SaveAssembly = 1 << 11,
        ReadOnly = 1 << 12,
        KeepCopyFrom = 1 << 13,
        Assert = 1 << 14,
        Compact = 1 << 15,
        Checkin = 1 << 16,
        LockOperator = 1 << 17,
        FactoryNotifyChanges = 1 << 18,
    }

    /// <summary>Something that writes code into the sections of a generated class.</summary>
    public interface ICodeGenerator
    {
        void RegisterEnvironment(CodingParameter cp);
        void GenerateCode(string section, CodingParameter cp);
    }

    /// <summary>Writer with nested, checked blocks.</summary>
    public interface IBlockWriter
    {
        System.IO.TextWriter writer { get; }
        GeneratedClass CurrentClass { get; }
        void BeginBlock(int block, string line);
        void BeginBlock(int block);
        void EndBlock(int block);
        void BeginRegion(int block, string name);
        void EndRegion(int block);
    }

    /// <summary>Suffix with which a member is called in generated code, e.g. "()" for methods.</summary>
    public interface ICodeCalling
    {
        string Convention(object callee);
    }

    /// <summary>Code for access to a previous-period value.</summary>
    public interface IPrevPeriodCall
    {
        string Call(LanguageFormatter language, string name, int index, string callingconvention);
        void Register(string name);
    }

    /// <summary>Group-lock section of a generated class.</summary>
    public interface GLS
    {
        bool CreateLockVariable(IBlockWriter bw, string membername, string typename);
        void CreateLockGet(IBlockWriter bw, string membername, string calling, string typeName, List<string> codebefore);
    }

    public interface IReadonlyAttributed<TOwner>
    {
        T GetAttribute<T>(AttrID<TOwner> id);
        T GetAttribute<T>(AttrID<TOwner, T> id);
        bool HasAttribute(AttrID<TOwner> id);
        IEnumerable<string> DumpAttributes();
    }

    public interface IAttributed<TOwner> : IReadonlyAttributed<TOwner>
    {
        void SetAttribute<T>(AttrID<TOwner> id, T value);
        void SetAttribute<T>(AttrID<TOwner, T> id, T value);
        void ClearAttribute<TValue>(AttrID<TOwner> id);
        void ClearAttribute<TValue>(AttrID<TOwner, TValue> id);
    }

    /// <summary>Attributes of a property.</summary>
    public interface IAttributed : IAttributed<Prop>
    {
    }

    /// <summary>Property source that supplies its own code for a generated class (see ICPS.CodeProperty).</summary>
    public interface ICodedPropertySource
    {
        string ToCodeString(CodingParameter cp);
        /// <returns>a CodeDom expression, or null</returns>
        System.CodeDom.CodeExpression ToCode(CodingParameter cp);
    }

    /// <summary>Object of a generated class that is bound once to related objects, then locked.</summary>
    public interface IRelation
    {
        void SetOnce(string name, object content);
        void CheckLock();
    }
}
