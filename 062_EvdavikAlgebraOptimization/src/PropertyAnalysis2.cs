/*
 * Holds the optimization state of one formula property inside a TemplateAnalysis2. That state
 * covers the parts that still need it (UsedParts flags), external use operators, volatility,
 * constant value, synonym and predecessor links, and the dependency edges kept on its FormulaItem.
 * The setters for ExternalUse, ReplacedBySynonym and DependingPredecessor keep the Used flags in
 * step, and clearing the last flag removes the property from the analysis through ta.Ignore.
 * SetVolatility spreads mercurial state to dependencies and can swap the item for a plain data
 * item. PrepareMultiplication and PrepareCompilation later copy the resulting state onto the
 * item's template as attributes.
 */
using Evdavik.Compiler;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;


namespace Evdavik.Algebra.Optimization
{
    [DebuggerDisplay("PropertyAnalysis2 {name}")]
    public sealed class PropertyAnalysis2
    {
        /// <summary>
        /// Taken from the item at construction and kept even when ReplaceWithData swaps in a new
        /// Item.
        /// </summary>
        public readonly string name;
        public int Rank;
        public FormulaItem Item { get; set; }
        /// <summary>
        /// Bit set of op values; (op)0 means no external use.
        /// </summary>
        private op m_externalUse;
        private VolatileState m_volatile;
        public VolatileState Volatile { get { return m_volatile; } }
        /// <summary>
        /// Set only by SetInitialConstant and cleared when volatility moves away from
        /// steadyconstant.
        /// </summary>
        public object ConstantValue { get; private set; }
        /// <summary>
        /// Starts as Member only; a value of 0 means the property has been removed from the
        /// analysis.
        /// </summary>
        public UsedParts Used { get; private set; }
        /// <summary>
        /// Clears the given flags. Once none remain, a PredecessorItem first unhooks itself from
        /// the property whose template it belongs to, and that property's DependingPredecessor
        /// setter then drops its own Predecessor flag. After that the analysis is told to ignore
        /// this property.
        /// </summary>
        public void Ignore(UsedParts parts, string comment)
        {
            // change: remove parts/flags
            Used &= ~parts;
            // if flag is empty, no one wants this property
            if (Used == 0)
            {
                // remove dependent predecessor from predecessor's item, so CalculateImplicitFormula does not throw
                if (Item is PredecessorItem)
                    ta.All[Item.templ.Name].DependingPredecessor = null;
                // remove self from template analysis
                ta.Ignore(this);
            }
        }
        /// <summary>
        /// Owning analysis, used for lookups in All, removal and item replacement.
        /// </summary>
        private readonly TemplateAnalysis2 ta;

        #region IVersionPart
        PropertyAnalysis2 m_rbs;
        /// <summary>
        /// Setting null drops the Synonym flag from the previous synonym, which may remove it.
        /// Setting a synonym marks it as needed only while this property is an accessor. Example:
        /// accessor X gets synonym S, so S gains Synonym; setting X's synonym back to null then
        /// removes S unless other flags keep it.
        /// </summary>
        public PropertyAnalysis2 ReplacedBySynonym
        {
            get { return m_rbs; }
            set
            {
                if (value == null && m_rbs != null)
                    m_rbs.Ignore(UsedParts.Synonym, "Replaced by Synonym");
                m_rbs = value;
                if (value != null && Used.HasFlag(UsedParts.Accessor))
                    value.Used |= UsedParts.Synonym;
            }
        }
        #endregion

        #region IPredecessorPart
        PropertyAnalysis2 m_dp;
        /// <summary>
        /// A predecessor item may not have a predecessor of its own and throws. Null clears the
        /// Predecessor flag through Ignore, which can remove this property; any other value adds
        /// the flag.
        /// </summary>
        public PropertyAnalysis2 DependingPredecessor
        {
            get { return this.m_dp; }
            set
            {
                if (this.Item is PredecessorItem)
                    throw new InvalidOperationException("predecessor cannot have predecessor");

                this.m_dp = value;
                if (this.m_dp == null)
                {
                    // predecessor has become null
                    this.Ignore(UsedParts.Predecessor, "Predecessor removed");
                    return;
                }
                Used |= UsedParts.Predecessor;
            }
        }
        #endregion

        public PropertyAnalysis2(TemplateAnalysis2 ta, FormulaItem item)
        {
            this.ta = ta;
            this.Item = item;
            this.name = Item.name;
            this.Used = UsedParts.Member;
            this.m_externalUse = (op)0;
            this.ConstantValue = null;
        }

        #region comments
        /// <summary>
        /// AddComment is marked Conditional on the DEBUG1 symbol, so its calls are compiled away
        /// unless that symbol is defined.
        /// </summary>
        public List<string> comments;

        [Conditional("DEBUG1")]
        public void AddComment(String comment)
        {
            this.comments.Add(comment);
        }
        #endregion

        #region BaseFor
        /// <summary>
        /// Records the edge in both directions: this property is a base for other, and other
        /// depends on this property.
        /// </summary>
        public void AddBaseForMe(PropertyAnalysis2 other)
        {
            Item.BaseFor.Add(other);
            other.Item.DependsFrom.Add(this);
        }
        /// <summary>
        /// Undoes both sides of an AddBaseForMe edge and throws if either side is absent, so each
        /// call must match an earlier add.
        /// </summary>
        public void RemoveBaseForMe(PropertyAnalysis2 other)
        {
            if (Item.BaseFor.Remove(other) == false)
                throw new InvalidOperationException(String.Format("removing not present base {0} for {1}", name, other.name));
            if (other.Item.DependsFrom.Remove(this) == false)
                throw new InvalidOperationException(String.Format("removing not present depedency {0} for {1}",  name, other.name));
        }
        #endregion BaseFor

        #region NecessaryForSomebody
        /// <summary>
        /// True while some other party still needs the value: external use, a dependent property, a
        /// property using it as predecessor, or a synonym role. FindUnusedMembers removes
        /// properties for which this is false.
        /// </summary>
        public bool NecessaryForSomebody {
            get 
            {
                return m_externalUse != (op)0 || Item.BaseFor.Count > 0 || this.DependingPredecessor != null || Used.HasFlag(UsedParts.Synonym);
            }
        }
        #endregion NecessaryForSomebody

        #region ExternalUse
        /// <summary>
        /// A Mul bit forces mercurial volatility; any nonzero value marks the property as an
        /// accessor, and zero drops Accessor through Ignore, which can remove the property.
        /// </summary>
        public op ExternalUse
        {
            get { return m_externalUse; }
            set
            {
                m_externalUse = value;
                if ((m_externalUse & op.Mul) == op.Mul)
                    this.SetVolatility(VolatileState.mercurial);
                if (m_externalUse != (op)0) 
                    Used |= UsedParts.Accessor;
                else Ignore(UsedParts.Accessor, "Acessor removed");
            }
        }
        #endregion

        #region Volatile
        /// <summary>
        /// Does nothing if the state is unchanged; leaving steadyconstant discards ConstantValue.
        /// Mercurial cascades to every dependency whose own item does not report steadyconstant or
        /// changeless. Steadyconstant and changeless swap the item for data when the item allows
        /// it.
        /// </summary>
        public void SetVolatility(VolatileState v)
        {
            if (m_volatile != v)
            {
                if (m_volatile == VolatileState.steadyconstant)
                    ConstantValue = null;

                m_volatile = v;

                switch (v)
                {
                    case VolatileState.mercurial:
                        // cascade
                        foreach (PropertyAnalysis2 b in this.Item.DependsFrom)
                        {
                            // Asks the dependency's item for its volatility instead of reading the
                            // stored state.
                            VolatileState bv = b.Item.Volatile(b);
                            if (bv != VolatileState.steadyconstant && bv != VolatileState.changeless)
                                b.SetVolatility(VolatileState.mercurial);
                        }
                        break;
                    case VolatileState.steadyconstant:
                        if (Item.AllowReplaceWithData == false)
                            break;
                        this.ReplaceWithData();
                        break;
                    case VolatileState.changeless:
                        if (Item.AllowReplaceWithData)
                            this.ReplaceWithData();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// A null value is stored as 0.0. Volatility is set first because it may replace Item, so
        /// the attributes below go to the template of whatever Item holds afterwards.
        /// </summary>
        public void SetInitialConstant(object constvalue)
        {
            this.SetVolatility(VolatileState.steadyconstant);
            this.ConstantValue = constvalue ?? 0.0;
            if (Item.templ != null)
            {
                Item.templ.SetAttribute<bool>(AccessorAttributes.SteadyConstantAttribute,true);
                SetAttributeNumeric(Item.templ, AccessorAttributes.ConstantValueAttribute, ConstantValue);
            }
        }

        /// <summary>
        /// Detaches from every dependency, using a ToList snapshot because RemoveBaseForMe changes
        /// DependsFrom during the loop. It then puts a fresh data item under the same name and
        /// carries the dependents over. The dependents still list this analysis in their
        /// DependsFrom, so only the forward list needs rebuilding.
        /// </summary>
        internal void ReplaceWithData()
        {
            // Captured before Item is replaced, because afterwards Item.BaseFor refers to the new
            // item.
            var list = Item.BaseFor;
            foreach (PropertyAnalysis2 d in Item.DependsFrom.ToList())
            {
                d.RemoveBaseForMe(this);
            }
            Item = new DataItem(new PropertyDataTemplate<double>(name));
            foreach (PropertyAnalysis2 notransitive in list)
            {
                Item.BaseFor.Add(notransitive);
            }
            ta.ReplaceItem(this);
        }
        #endregion Volatile

        #region Locking
        public bool Lockable()
        {
            // Only still-used function items that are not steady constants qualify.
            return Used != 0 && Item is FunctionItem && !(this.Volatile == VolatileState.steadyconstant);
        }
        #endregion Locking

        #region CheckVolatile
        /// <summary>
        /// Works out volatility once, for properties still at unknown; returns true only when it
        /// did so.
        /// </summary>
        public bool CheckVolatile()
        {
            if (Volatile != VolatileState.unknown)
                return false;
            SetVolatility(this.Item.Volatile(this));
            return true;
        }
        #endregion CheckVolatile

        #region CheckVorjahr
        public bool CheckVorjahr()
        {
            // Reads state only: true when there is at least one dependency and every dependency
            // name starts with "_pred_".
            if (Item.DependsFrom.Any() && Item.DependsFrom.All(x => x.name.StartsWith("_pred_")))
                return true;
            return false;
        }
        #endregion CheckVorjahr

        #region InlineUniqueUse
        /// <summary>
        /// Applies when exactly one executable property uses this one and there is neither a
        /// predecessor nor external use. The term is inlined there, then the Member part is
        /// dropped.
        /// </summary>
        public bool InlineUniqueUse()
        {
            if (Item.BaseFor.Count == 1 && DependingPredecessor == null && ExternalUse == (op)0 &&
                Item.BaseFor.Count == 1 && DependingPredecessor == null && 
                Item.BaseFor[0].Item is ExecutableItem)
            {
                (Item.BaseFor[0].Item as ExecutableItem).Inline(Item.BaseFor[0], this, "M005: Inline unique use");
                // Rechecked after Inline, so the property survives as a predecessor if one was
                // attached during inlining.
                if (DependingPredecessor == null)
                    this.Ignore(UsedParts.Member, "Unique Use (M005)");
                return true;
            }
            return false;
        }
        #endregion InlineUniqueUse

        #region CheckUnnecessarySubTerms
        /// <summary>
        /// Example: P depends on data items D1 and D2, each with no external use and feeding only
        /// P; if P's item allows it, P becomes plain data and the method returns true.
        /// </summary>
        public bool CheckUnnecessarySubTerms()
        {
            bool r = false;
            if (Item.DependsFrom.Any())
            {
                if (Item.AllowReplaceWithData)
                {
                    // only dependency items from simple double js items 
                    if (Item.DependsFrom.All(x => x.Item is DataItem && x.ExternalUse == 0 && x.Item.BaseFor.Count == 1))
                    {
                        ReplaceWithData();
                        r = true;
                    }
                }
            }
            return r;
        }
        #endregion CheckUnnecessarySubTerms

        /// <summary>
        /// When the external use contains every bit of op.AddMul, each dependency of the template
        /// that the analysis knows is forced to mercurial; properties without a template are
        /// skipped.
        /// </summary>
        public void PrepareMultiplication()
        {
            var pvt = this.Item.templ;
            if (pvt == null)
                return;

            if ((this.ExternalUse & op.AddMul) == op.AddMul)
            {
                // all volatile dependencies must be mercurial
                Dependency[] dep = pvt.DependsFrom();
                if (dep != null)
                {
                    foreach (Dependency d in dep)
                    {
                        if (this.ta.All.ContainsKey(d.Item))
                            this.ta.All[d.Item].SetVolatility(VolatileState.mercurial);
                    }
                }
            }
        }

        /// <summary>
        /// Writes the analysis result onto the template; a predecessor item only receives its first
        /// value, and only when one is set.
        /// </summary>
        public void PrepareCompilation() {
            var pvt = this.Item.templ;
            if (pvt == null)
                return;

            if (Item is PredecessorItem)
            {
                var targ = Item as PredecessorItem;
                if (targ.FirstValue != null)
                    PropertyAnalysis2.SetAttributeNumeric(pvt, AccessorAttributes.PredFirstAttribute, targ.FirstValue);
            }
            else
            {
                if (this.Volatile == VolatileState.steadyconstant)
                {
                    pvt.SetAttribute(AccessorAttributes.SteadyConstantAttribute, true);
                    PropertyAnalysis2.SetAttributeNumeric(pvt, AccessorAttributes.ConstantValueAttribute, this.ConstantValue);
                }
                else if (this.Volatile == VolatileState.changeless)
                {
                    pvt.SetAttribute(AccessorAttributes.ChangelessAttribute, true);
                }

                if (this.Used.HasFlag(UsedParts.Accessor))
                    pvt.SetAttribute(AccessorAttributes.AccessorAttribute, true);
                if (this.Used.HasFlag(UsedParts.Predecessor))
                    pvt.SetAttribute(AccessorAttributes.PredecessorAttribute, true);
                if (this.Used == 0)
                    pvt.SetAttribute(AccessorAttributes.IgnoreAttribute, true);

                if ((this.ExternalUse & op.AddMul) == op.AddMul)
                    pvt.SetAttribute(AccessorAttributes.MulAttribute, true);
                // Add is marked only when both the Predecessor and Mul bits are present.
                if ((this.ExternalUse & (op.Predecessor | op.Mul)) == (op.Predecessor | op.Mul))
                    pvt.SetAttribute(AccessorAttributes.AddAttribute, true);

                // A const item's template joins the temporary template as an internal changeless
                // value initialized from its formula, in the same way as ChangelessConstants.
                var ci = this.Item as ConstItem;
                if (ci != null)
                {
                    ta.temporary.AddValue(pvt);
                    pvt.SetAttribute(AccessorAttributes.InternalAttribute, true);
                    pvt.SetAttribute(AccessorAttributes.ChangelessAttribute, true);
                    pvt.SetAttribute(AccessorAttributes.InitializeAttribute, ci.InitialFormula);
                }
            }
        }

        /// <summary>
        /// Writes a numeric value as C# source text using the invariant culture, so 1.5 becomes
        /// "1.5" under any culture. NaN and infinities of double and float become named literals
        /// such as "double.NaN". Non-formattable values use ToString, and a null template or value
        /// throws.
        /// </summary>
        private static void SetAttributeNumeric(PropertyValueTemplate pvt, Algebra.Attributes.AttrID<Prop, string> key, object value)
        {
            if (pvt == null)
                throw new ArgumentNullException();
            if (value == null)
                throw new ArgumentNullException();

            if (value is IFormattable)
            {
                string np = null;
                if (value is double)
                {
                    if (Double.IsNaN((double)value))
                        np = "double.NaN";
                    else if (Double.IsNegativeInfinity((double)value))
                        np = "double.NegativeInfinity";
                    else if (Double.IsPositiveInfinity((double)value))
                        np = "double.PositiveInfinity";
                }
                else if (value is Single)
                {
                    if (Single.IsNaN((Single)value))
                        np = "float.NaN";
                    else if (Single.IsNegativeInfinity((Single)value))
                        np = "float.NegativeInfinity";
                    else if (Single.IsPositiveInfinity((Single)value))
                        np = "float.PositiveInfinity";
                }
                if (String.IsNullOrEmpty(np))
                    np = (value as IFormattable).ToString(null, System.Globalization.CultureInfo.InvariantCulture);
                pvt.SetAttribute(key, np);
            }
            else
                pvt.SetAttribute(key, value.ToString());
        }
    }
}
