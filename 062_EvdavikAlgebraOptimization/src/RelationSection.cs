/*
 * Generates an IRelation implementation into a generated class from a list of relation targets.
 * RegisterEnvironment adds the interface to the current class, and CreateNestedCode writes the
 * body only when called for the "Member" parent section. The body holds one field per target, a
 * SetOnce switch that assigns fields by key until the relation is locked, and a CheckLock that
 * null-checks nullable targets and then sets the lock. DummyClass has the shape of such output for
 * three targets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra.Parsing;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Algebra.Formatter;
using Evdavik.Algebra;
using Evdavik.Algebra.Optimization.Terms;

namespace Evdavik.Algebra.Optimization
{
    public class RelationSection : CodeSection
    {
        public const string SectionName = "Relations";
        /// <summary>
        /// Kept in insertion order, which fixes the order of the generated fields, cases and null
        /// checks.
        /// </summary>
        private readonly List<RelationTarget> targets;

        public RelationSection()
        {
            this.targets = new List<RelationTarget>();
            this.Name = SectionName;
        }
        public RelationSection(RelationTarget target)
        {
            this.targets = new List<RelationTarget>() { target };
            this.Name = SectionName;
        }
        public RelationSection(IEnumerable<RelationTarget> target)
        {
            this.targets = new List<RelationTarget>(target);
            this.Name = SectionName;
        }
        public void AddTarget(RelationTarget target)
        {
            this.targets.Add(target);
        }

        /// <summary>
        /// Any parent section other than "Member" produces no code.
        /// </summary>
        public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            if (ParentSection == "Member")
            {
                ImplementRelation(cp);
            }
        }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            cp.CurrentClass.AddInterface<IRelation>(true);
        }

        private void ImplementRelation(CodingParameter cp)
        {
            cp.writer.InnerWriter.WriteLine("#region \"IRelation\"");

            // write member variables
            foreach (var x in targets)
            {
                // Example: target key "param", name "object1", type "Type1" with no modifier gives
                // "private Type1 object1;".
                cp.writer.WriteLine(x.AccessModifier + " " + x.typename + " " + x.paramname + ";");
            }

            cp.writer.WriteLine("private bool m_relationLock = false;");
            // Block numbers 60, 61 and 62 each pair a BeginBlock with the EndBlock of the same
            // number.
            cp.BeginBlock(60, "void " + CodingParameter.TypeName<IRelation>() + ".SetOnce(string name, object Content)");
            // With no targets, the generated SetOnce always throws.
            if (targets.Any() == false)
                cp.writer.WriteLine("throw new InvalidOperationException(\"no related objects are defined\");");
            else
            {
                // Generated guard: once CheckLock has set the lock, every SetOnce call throws.
                cp.writer.WriteLine("if (m_relationLock) throw new InvalidOperationException(string.Format(\"IRelation.SetOnce called for {0} after Locking Relation\", name));");
                cp.BeginBlock(61, "switch (name)");
                foreach (var x in targets)
                {
                    // One case per key, casting Content to the target's declared type, so a wrong
                    // content type fails with a cast exception at run time.
                    cp.writer.WriteLine("case \"" + x.key + "\": " + x.paramname + "=(" + x.typename + ")Content; break;");
                }
                cp.writer.WriteLine("default: throw new InvalidOperationException(string.Format(\"IRelation.SetOnce item {0} unknown\", name));");
                cp.EndBlock(61);
            }
            cp.EndBlock(60);

            // write relation locking function
            cp.BeginBlock(62, "void " + CodingParameter.TypeName<IRelation>() + ".CheckLock()");
            foreach (var x in targets)
            {
                // Only targets marked nullable are checked; a non-nullable target gets no null
                // check before locking.
                if (x.nullable)
                    cp.writer.WriteLine("if (" + x.paramname + "==null) throw new ArgumentNullException(\"" + x.key + "\");");
            }
            cp.writer.WriteLine("m_relationLock = true;");
            cp.EndBlock(62);
            cp.writer.InnerWriter.WriteLine("#endregion");
        }
    }

    /// <summary>
    /// Hand-written example of the generated shape for three nullable targets with keys "param",
    /// "vorjahr" and "poll".
    /// </summary>
    internal class DummyClass : IRelation
    {
        private class Type1
        { }
        private class Type2
        { }
        private class Type3
        { }

        private Type1 object1;
        private Type2 object2;
        private Type3 object3;

        private bool m_relationLock;

        /// <summary>
        /// Example: SetOnce("vorjahr", x) stores x in object2 before locking; an unknown key, or
        /// any call after CheckLock, throws.
        /// </summary>
        void IRelation.SetOnce(string name, object Content)
        {
            if (m_relationLock) {
                throw new InvalidOperationException(string.Format("IRelation.SetOnce called for {0} after Locking Relation", name));
            }
            switch (name)
            {
                case "param":
                    this.object1 = (Type1)Content;
                    break;
                case "vorjahr":
                    this.object2 = (Type2)Content;
                    break;
                case "poll":
                    this.object3 = (Type3)Content;
                    break;
                default:
                    throw new InvalidOperationException(string.Format("IRelation.SetOnce item {0} unknown", name));
            }
        }
        /// <summary>
        /// Every field must have been set before the lock is taken; otherwise the missing key is
        /// reported and the relation stays unlocked.
        /// </summary>
        void IRelation.CheckLock()
        {
            if (this.object1 == null) {
                throw new ArgumentNullException("param");
            }
            if (this.object2 == null) {
                throw new ArgumentNullException("vorjahr");
            }
            if (this.object3 == null) {
                throw new ArgumentNullException("poll");
            }
            this.m_relationLock = true;
        }
    }
}
