/*
 * Emits the generated class's predecessor code: a private IPredecessor field, explicit
 * IPredecessor members for synonyms, fields and constants, and Previous and ConstPrevious
 * properties. Create inspects the base class by reflection. It returns NewPredecessorMember unless
 * both SetPinned and SetUnpinned exist there as virtual non-public instance methods, and in that
 * case it returns InheritPredecessorMember, which also overrides both. Template must be set, as
 * Create does, before Synonym or Calling are used. The field that ImplementCommon declares is
 * assigned by the code that Implement emits.
 */
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;

namespace Evdavik.Compiler
{
    abstract class PredecessorMember
    {
        /// <summary>
        /// Name of the generated field that holds the current predecessor; every emitted statement
        /// refers to it through this constant.
        /// </summary>
        public const string PredecessorVariable = "_pred_";

        public abstract void Implement(CodingParameter cp, IEnumerable<VorjahresCode.ForeignClass> foreigners); // ForeignPredecessorListenerClass 


        protected IReadonlyTemplate Template { get; set; }


        public static PredecessorMember Create(Type baseClass, IReadonlyTemplate template)
        {
            MethodInfo setpin = baseClass.GetMethod("SetPinned", BindingFlags.Instance | BindingFlags.NonPublic);
            // Any missing or non-virtual method falls back to NewPredecessorMember, so overrides
            // are only generated when both exist and are virtual.
            if (setpin == null || !setpin.IsVirtual)
            {
                return new NewPredecessorMember() { Template = template };
            }

            // wenn SetPinned vorhanden ist, ist SetUnpinned auch vorhanden
            MethodInfo setUnpin = baseClass.GetMethod("SetUnpinned", BindingFlags.Instance | BindingFlags.NonPublic);
            if (setUnpin == null || !setUnpin.IsVirtual)
            {
                return new NewPredecessorMember() { Template = template };
            }

            return new InheritPredecessorMember() { Template = template };
        }


        protected PropertyValueTemplate Synonym(PropertyValueTemplate pvt)
        {
            return AccessorAttributes.Synonym(pvt, Template);
        }

        /// <summary>
        /// Returns the calling-convention text appended after the synonym's name in the emitted
        /// return expression.
        /// </summary>
        protected string Calling(PropertyValueTemplate pvt, CodingParameter cp)
        {
            return cp.cga.CodeCalling.Convention(Synonym(pvt));
        }

        public void ImplementCommon(CodingParameter cp, IEnumerable<PropertyValueTemplate> reference)
        {
            // The field starts as ZeroPredecessorWrap.Instance, so it holds a wrapper before
            // anything is assigned.
            cp.writer.WriteLine($"private IPredecessor {PredecessorVariable} = ZeroPredecessorWrap.Instance;");

            foreach (PropertyValueTemplate pvt in reference)
            {
                PropertyValueTemplate synonym = Synonym(pvt);
                // Synonym returns the same instance when there is no synonym, so reference
                // equality tells the two cases apart.
                if (!ReferenceEquals(synonym, pvt))
                {
                    // im Fall eines Synonyms, wird das Interface aus einem Synonym zusammengestrickt
                    cp.writer.WriteLine($"// {synonym.Name} is Synonym to {pvt.Name}");

                    // Methods get a parameterless explicit method, and others a get-only property.
                    // For property A that is a synonym of B this emits roughly "T IPredecessor.A {
                    // get { return B…;}}", where … is the calling text.
                    string method = (pvt.CompiledMemberType() == CompiledMemberType.method) ? "{0} IPredecessor.{1}() {{ return {2}{3};}} " : "{0} IPredecessor.{1} {{ get {{ return {2}{3};}}}}";
                    cp.writer.WriteLine(method, pvt.CodeTypeName, pvt.Name, synonym.Name, Calling(synonym, cp));
                }
                else
                {
                    // im Normalfall kann begründet werden, dasd   Property genau auf sich selbst referenziert.
                    CompiledMemberType cmt = pvt.CompiledMemberType();
                    // Properties and methods without a synonym get no member here.
                    if (cmt == CompiledMemberType.field || cmt == CompiledMemberType.constant)
                    {
                        // Methoden werden immer in der Basisklasse implementiert
                        cp.writer.WriteLine("{0} IPredecessor.{1} {{ get {{ return {1};}}}}", pvt.CodeTypeName, pvt.Name);
                    }
                }
            }
        }

        protected void PreviousProperty(CodingParameter cp, IEnumerable<VorjahresCode.ForeignClass> foreigners)
        {
            // The setter checks in this order: null or IsNull, IPredecessor, each foreign class,
            // PropertyProvider, then anything else. An IPredecessor value is therefore stored
            // unwrapped, and foreign classes are matched before the PropertyProvider test.
            cp.BeginBlock(16, "public IPrevious Previous");
            cp.BeginBlock(17, "get");
            cp.writer.WriteLine($"return {PredecessorVariable};");
            cp.EndBlock(17);

            cp.BeginBlock(18, "set");
            cp.writer.WriteLine($"if (value==null || value.IsNull) {PredecessorVariable} = ZeroPredecessorWrap.Instance;");
            cp.BeginBlock(19, "else");
            cp.writer.WriteLine($"if (value is IPredecessor) {PredecessorVariable} = (IPredecessor)value;");
            foreach (var foreign in foreigners)
            {
                cp.writer.WriteLine($"else if (value is {foreign.classname}) {PredecessorVariable} = new " + foreign.WrapperClassName + "((" + foreign.classname + ")value);");
            }


            cp.writer.WriteLine($"else if (value is {typeof(PropertyProvider).FullName}) {PredecessorVariable} =  new AccessorBasedPredecessorWrap((" + typeof(PropertyProvider).FullName + ")value);");
            // The last branch passes the value as ISmartPrevious, which is null for values not
            // implementing it.
            cp.writer.WriteLine($"else {PredecessorVariable} = new GenericPredecessorWrap(value as ISmartPrevious);");

            cp.EndBlock(19);
            cp.EndBlock(18);
            cp.EndBlock(16);
        }

        protected void ConstPreviousProperty(CodingParameter cp, IEnumerable<VorjahresCode.ForeignClass> foreigners)
        {
            cp.BeginBlock(21, "public IPrevious ConstPrevious");
            cp.BeginBlock(22, "get");
            // Each read builds a new ConstPredecessorWrap around the generated class's Vorjahr
            // member.
            cp.writer.WriteLine("return new ConstPredecessorWrap(Vorjahr);");
            cp.EndBlock(22);
            cp.EndBlock(21);
        }
    }

    /// <summary>
    /// Used when the base class offers no overridable pinning hooks, so only the two properties are
    /// emitted.
    /// </summary>
    class NewPredecessorMember : PredecessorMember
    {
        public override void Implement(CodingParameter cp, IEnumerable<VorjahresCode.ForeignClass> foreigners)
        {
            base.PreviousProperty(cp, foreigners);
            base.ConstPreviousProperty(cp, foreigners);
        }
    }

    class InheritPredecessorMember : PredecessorMember
    {
        public override void Implement(CodingParameter cp, IEnumerable<VorjahresCode.ForeignClass> foreigners)
        {
            PreviousProperty(cp, foreigners);
            ConstPreviousProperty(cp, foreigners);

            // Port von IPrevious Getter -> IPredecessor Interface
            cp.writer.WriteLine("private IPredecessor  __GWP;");
            // Created once on first use and reused, wrapping a PreviousJahr built from the
            // generated object itself.
            cp.writer.WriteLine("private IPredecessor GWPInstance { get { return __GWP ?? (__GWP = new GenericPredecessorWrap(new teldarel.data.PreviousJahr(this))); }}");

            cp.BeginBlock(16, "protected override void SetPinned(PropertyProvider previous)");
            // The base implementation runs first, then the predecessor field is replaced.
            cp.writer.WriteLine("base.SetPinned(previous);");


            cp.writer.WriteLine($"if (previous==null) {PredecessorVariable} = ZeroPredecessorWrap.Instance;");
            cp.writer.WriteLine($"else if (previous is IPredecessor) {PredecessorVariable} = (IPredecessor)previous;");
            foreach (var foreign in foreigners)
            {
                cp.writer.WriteLine($"else if (previous is {foreign.classname}) {PredecessorVariable} = new " + foreign.WrapperClassName + "((" + foreign.classname + ")previous);");
            }

            // previous is typed PropertyProvider, so after the specific cases every other value
            // gets an AccessorBasedPredecessorWrap.
            cp.writer.WriteLine($"else {PredecessorVariable} = new AccessorBasedPredecessorWrap(previous);");

            cp.EndBlock(16);

            cp.BeginBlock(16, "protected override void SetUnpinned()");
            cp.writer.WriteLine("base.SetUnpinned();");
            // Unpinning points the field back to the lazily created wrapper around this object's
            // own previous year.
            cp.writer.WriteLine($"{PredecessorVariable} = GWPInstance;");
            cp.EndBlock(16);
        }
    }



    /// <summary>
    /// Immutable description of one member referenced through a predecessor, all set by the
    /// constructor.
    /// </summary>
    [DebuggerDisplay("PredecessorReference {Member}")]
    public class PredecessorReference
    {
        public string Member { get; }

        public CompiledMemberType CompiledMemberType { get; }

        public string CodeTypeName { get; }

        public Type DataType { get; }



        public IReadonlyAttributed<Prop> Attributes { get; }

        public IDType<Prop> MemberKey { get; }


        public PredecessorReference(string member, CompiledMemberType cmt, string codeTypeName, Type dataType, IReadonlyAttributed<Prop> attributes, IDType<Prop> memberkey)
        {
            Member = member;
            CompiledMemberType = cmt;
            CodeTypeName = codeTypeName;
            DataType = dataType;
            Attributes = attributes;
            MemberKey = memberkey;
        }


        /// <summary>
        /// Fields, properties and constants count as properties and methods do not; any other
        /// CompiledMemberType value throws InvalidOperationException.
        /// </summary>
        public bool IsProperty
        {
            get
            {
                switch (CompiledMemberType)
                {
                    case CompiledMemberType.field:
                    case CompiledMemberType.property:
                    case CompiledMemberType.constant: return true;
                    case CompiledMemberType.method: return false;
                    default:
                        throw new InvalidOperationException();
                }
            }
        }
    }
}
