/*
 * Names, formats and structures the result positions of the universal-impact covenant check, and
 * sets up the simulation component that produces them. GefährdungsWktNamer handles names starting
 * with "_CC_UI_": a trailing "_2" marks the conditional variant, "Total" is the overall hazard
 * probability, and any other suffix is looked up among ImpactData's target positions. It also
 * offers a two-group display tree, unconditional and conditional. UniversalImpactComponent reads
 * ImpactData from the simulation document and builds a CustomConditionEffect whose total position
 * uses the same "_CC_UI_Total" name the namer labels.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
//using Elements;
using norlebex.Risiken;
using norlebex.Risiken.Zielwert;
//using Render;
using Evdavik;
//using Evdavik.DataTypeProxies;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Framework;
//using Evdavik.Framework.Elements;
//using Evdavik.Framework.Tools;
using Evdavik.Services;
//using Evdavik.Structures;
using teldarel.common;
using Evdavik.Framework.Simulation;
//using Element = Evdavik.Framework.Elements.Element;
//using Evdavik.Internal;
using Evdavik.Aggr;
using Evdavik.Sim;
//using Evdavik.Framework.Simulation.Results;
//using Evdavik.Framework.Interface.Controls;
//using Evdavik.Structures.Results.inside.Documents;
//using Elements.Global;
//using Evdavik.Framework.Components;

namespace norlebex.gesamtrating.UniversalImpact
{
    public class GefährdungsWktNamer: IResultPositionLabel
    {
        public const string prefix = "_CC_UI_";
        readonly ImpactData m_list;
        readonly IResultPositionLabel m_owner;
        readonly INumberFormat<double> m_currency;
        public GefährdungsWktNamer(ImpactData list, IResultPositionLabel owner, INumberFormat<double> currency)
        {
            m_list = list;
            m_owner = owner;
            m_currency = currency;
        }

        public INumberFormat<double> PositionFormatter(string name, FormatGrading grading)
        {
            // Only prefixed names get a format here; any other name returns null.
            if (!name.StartsWith(prefix))
                return null;
            // Percent grading gets the brief unitless format, every other grading the full
            // unitless one.
            return grading == FormatGrading.Percent ? currency.unitlessbrief : currency.unitless;
        }

        public numberstyle PositionStyle(string name)
        {
            // Every name, prefixed or not, is styled as currency.
            return numberstyle.currency;
        }

        public string PositionLabel(string name, FormatGrading grading)
        {
            var t = _CentralServices.Translator(Central.Instance);
            if (name.StartsWith(prefix))
            {
                var appendix = string.Empty;
                // For example "_CC_UI_Total_2" becomes "_CC_UI_Total" with the translated
                // conditional appendix, so search below is "Total".
                if (name.EndsWith("_2"))
                {
                    name = name.Substring(0, name.Length - 2);
                    appendix = t["Covenants.Appendix.Bedingt"];
                }
                var search = name.Substring(prefix.Length);
                if (search == "Total")
                    return appendix = t["Covenants.Gefährdungswahrscheinlichkeit"] + appendix;

                // The first target whose Name equals the suffix wins; with no match the method
                // falls through to an empty label.
                var pos = m_list.Zielposition.FirstOrDefault(x => x.Name == search);
                if (pos != null)
                {
                    // The default format is the owner's absolute formatter for that position, so
                    // numbers in the formula appear as the owner would show them.
                    CurrencyFormatter nff = new CurrencyFormatter(m_currency);
                    nff.SetFormat("default",  m_owner.PositionFormatter(pos.Name, FormatGrading.Absolute));
                    return ZielLabel(nff, pos, appendix);
                }
            }
            // Reached for unprefixed names and for suffixes matching no target position.
            return string.Empty;
        }

        string ZielLabel(IFormatProvider nff, Zielposition c, string appendix)
        {
            // The label is the position's formula text, with position references resolved through
            // the owner, followed by the appendix.
            return c.ToFormula(new CustomCondition.DefaultPositionCall(m_owner), nff)+ appendix;
        }

        /// <summary>
        /// Builds the same formatter PositionLabel creates inline, for use by SuggestedStructure.
        /// </summary>
        private CurrencyFormatter ZielFormat(string name)
        {
            CurrencyFormatter nff = new CurrencyFormatter(m_currency);
            nff.SetFormat("default", m_owner.PositionFormatter(name, FormatGrading.Absolute));
            return nff;
        }

        public IEnumerable<IDisplayPosition> SuggestedStructure()
        {
            var t = _CentralServices.Translator(Central.Instance);
            // With no target positions nothing is yielded.
            if (m_list.Zielposition.Any())
            {
                // Each label below uses the owner's absolute format of its own target position,
                // as PositionLabel does.
                var top = new PositionList.DisplayPosition("Universalimpact", t["Covenants.Gefährdungswahrscheinlichkeit"]);
                foreach (var item in m_list.Zielposition)
                    top.AddChildren(new PositionList.DisplayPosition(item.ConditionName, ZielLabel(ZielFormat(item.Name), item, string.Empty)));
                top.AddChildren(new PositionList.DisplayPosition(prefix + "Total", t["Covenants.Gefährdungswahrscheinlichkeit"]));
                yield return top;

                // The conditional group mirrors the first, with "_2" appended to every key.
                top = new PositionList.DisplayPosition("UniversalimpactBedingt", t["Covenants.Gefährdungswahrscheinlichkeit"] + t["Covenants.Appendix.Bedingt"]);
                foreach (var item in m_list.Zielposition)
                    top.AddChildren(new PositionList.DisplayPosition(item.ConditionName + "_2", ZielLabel(ZielFormat(item.Name), item, " (bedingt)")));
                top.AddChildren(new PositionList.DisplayPosition(prefix + "Total_2", t["Covenants.Gefährdungswahrscheinlichkeit"] + t["Covenants.Appendix.Bedingt"]));
                yield return top;
            }
        }
    }

    /// <summary>
    /// Protected fields give derived classes access to the rating impact, the input data and the
    /// result.
    /// </summary>
    public class Impactor
    {
        protected RatingImpact ri;
        protected ImpactData m_data;
        protected ImpactResult m_result;

        public Impactor(ImpactData data)
        {
        }
    }

    public class UniversalImpactComponent : CustomConditionComponent
    {
        /// <summary>
        /// m_validated and m_effect are set only when the document holds impact data; otherwise
        /// they keep their previous values.
        /// </summary>
        public override void CreateComponent(SimSetup setup)
        {
            IDocument doc = setup.Context.Get<IDocument>(Ctx.Document);
            if (doc.Member.ContainsKey(GR.ImpactData))
            {
                var data = doc.Get(GR.ImpactData);
                // Targets whose operator is NONE are dropped, so an empty array means there is
                // nothing to evaluate and no effect is created.
                m_validated = data.Zielposition.Select(x => new ValidatedCustomCondition(x)).Where(x=>x.COperator!=CustomCondition.ConditionOperator.NONE).ToArray();
                if (m_validated.Length > 0)
                {
                    // The abort condition is passed only when the parameters report it as not
                    // empty; otherwise the effect receives null.
                    var par = _AggrServicesExtension.ACParam(setup.Context.Get<IDocument>(Ctx.Document));
                    // Naming the total "_CC_UI_Total" lets GefährdungsWktNamer label it through
                    // its "Total" branch.
                    m_effect = new CustomConditionEffect(m_validated, par.IsAbortEmpty ? null : par.AbortCondition)
                    {
                        CreateTotalAs = GefährdungsWktNamer.prefix + "Total"
                    };
                }
            }
        }
    }
}
