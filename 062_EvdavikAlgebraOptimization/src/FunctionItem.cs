/*
 * Models a delegate-backed property as a node in the dependency analysis. UpdateDependencies reads
 * the template's declared dependencies and links each to a node in the analysis, creating shared
 * predecessor or placeholder nodes when they do not exist yet. Volatile then uses the template's
 * own classification or, for dependent templates, folds the states of the nodes in DependsFrom
 * into one. IdentifyCall finds the first reference to this item inside a compiled operator list
 * and reports how many operators the call spans.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Evdavik.Algebra.Variables;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Algebra.Optimization
{
    [SuppressMessage("Maintainability", "CA1062:Validate arguments of public methods", Justification = "<Pending>")]
    public class FunctionItem : FormulaItem
    {
        public FunctionItem(PropertyValueTemplate pvt)
        {
            name = pvt.Name;
            templ = pvt;
        }

        private List<PropertyAnalysis2> m_BaseFor = new List<PropertyAnalysis2>();
        public override IList<PropertyAnalysis2> BaseFor
        {
            get { return m_BaseFor; }
        }
        private List<PropertyAnalysis2> m_DependsFrom = new List<PropertyAnalysis2>();
        public override IList<PropertyAnalysis2> DependsFrom
        {
            get { return m_DependsFrom; }
        }

        public override void UpdateDependencies(TemplateAnalysis2 ta, PropertyAnalysis2 pa)
        {
            // A null result means the template declares no dependencies, and nothing is linked.
            Dependency[] d = templ.DependsFrom();
            if (d != null)
                foreach (Dependency dependency in d)
                {
                    PropertyAnalysis2 PAdf2;
                    // Ungrouped dependencies must already exist in ta.All, because the indexer
                    // lookup is not guarded.
                    if (dependency.Group == null) PAdf2 = ta.All[dependency.Item];
                    else if (String.Equals(dependency.Group, "Vorjahr", StringComparison.CurrentCultureIgnoreCase))
                    {
                        // Predecessor nodes are keyed "_pred_" plus the item name and created only
                        // once, so every "Vorjahr" dependency on the same item reuses the same
                        // node.
                        if (!ta.All.TryGetValue("_pred_" + dependency.Item, out PAdf2))
                        {
                            PAdf2 = new PropertyAnalysis2(ta, new PredecessorItem("_pred_" + dependency.Item, ta.All[dependency.Item].Item.templ, ta.All[dependency.Item]));
                            // The referenced item keeps its predecessor node, so the pair can be
                            // reached from either side.
                            ta.All[dependency.Item].DependingPredecessor = PAdf2;
                            ta.AddProp(PAdf2);
                        }
                    }
                    else if (String.Equals(dependency.Group, "Parameter", StringComparison.CurrentCultureIgnoreCase))
                    {
                        //is handled elswhere
                        PAdf2 = ta.All["_param_" + dependency.Item];
                    }
                    else
                    {
                        // Any other group resolves to a shared "_unk_" placeholder; UnknownItem
                        // reports mercurial, which makes an item mercurial when its state is
                        // folded from its dependencies.
                        if (!ta.All.TryGetValue("_unk_" + dependency.Item, out PAdf2))
                        {
                            UnknownItem ui = new UnknownItem("_unk_" + dependency.Item);
                            PAdf2 = new PropertyAnalysis2(ta, ui);
                            ta.AddProp(PAdf2);
                        }
                    }
                    // Whichever branch resolved the node, pa is registered as its dependent.
                    PAdf2.AddBaseForMe(pa);
                }
        }

        public override VolatileState Volatile(PropertyAnalysis2 pa)
        {
            // The template's classification decides first; only dependent templates look at their
            // inputs.
            switch (templ.IsConst())
            {
                case PropertyValueTemplate.ConstResult.isVolatile:
                    return VolatileState.mercurial;
                case PropertyValueTemplate.ConstResult.isConstant:
                    return VolatileState.steadyconstant;
                case PropertyValueTemplate.ConstResult.isDependent:
                    {
                        // All low 16 bits start set, so the AND below keeps only bits shared by
                        // every dependency; with no dependencies the value stays 0xffff and is
                        // reported as undetermined.
                        VolatileState vs = (VolatileState)0xffff;
                        foreach (PropertyAnalysis2 pa2 in DependsFrom)
                        {
                            // Zero means the dependency's state has not been computed yet, so it
                            // is evaluated before being read.
                            if (pa2.Volatile == 0) pa2.CheckVolatile();
                            // One mercurial input makes the whole item mercurial, and the
                            // remaining inputs are not examined.
                            if (pa2.Volatile == VolatileState.mercurial) return VolatileState.mercurial;
                            vs &= pa2.Volatile;
                        }
                        return vs == (VolatileState)0xffff ? VolatileState.undetermined : vs;
                    }
            }
            // Reached only for a ConstResult value not handled by the cases above.
            throw new InvalidOperationException();
        }

        public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
        {
            // Stays -1 when no operator matches.
            length = -1;
            for (int i = start; i < operations.Count; i++)
            {
                if (operations[i] is VariableExOperator && String.Equals(((IVariableDefinition)((VariableExOperator)operations[i]).Variable).VariableName, name, StringComparison.OrdinalIgnoreCase))
                {
                    // The span is the matched operator plus the values it pops; an operator
                    // popping 2 values gives length 3.
                    length = operations[i].StackUse().pop + 1;
                    return i;
                }
            }
            return -1;
        }
    }
}
