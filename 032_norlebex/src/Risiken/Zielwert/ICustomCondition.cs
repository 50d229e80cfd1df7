using System;
using System.Linq;
using Evdavik.Formatting;
using Evdavik.Sim;

namespace norlebex.Risiken.Zielwert
{
    /// <summary>
    /// A condition on a result position checked in the simulation: the position (optionally
    /// Faktor times Position2 plus Add) must stay on the side of the bound given by COperator.
    /// </summary>
    public interface ICustomCondition
    {
        double Add { get; }
        bool Conditional { get; }
        CustomCondition.ConditionOperator COperator { get; }
        double Faktor { get; }
        string Position { get; }
        string Position2 { get; }
    }

    /// <summary>Custom (covenant) conditions: their operators, formula texts and validation.</summary>
    public static class CustomCondition
    {
        /// <summary>Kind of bound a condition sets; NONE/Unknown conditions are not checked.</summary>
        public enum ConditionOperator
        {
            Unknown = 0,
            NONE = Unknown,
            Untergrenze,
            Obergrenze
        }

        /// <summary>Writes position references of a formula with the labels of the owner.</summary>
        public class DefaultPositionCall
        {
            readonly IResultPositionLabel m_owner;
            public DefaultPositionCall(IResultPositionLabel owner) { m_owner = owner; }
            public string Call(string position) => m_owner?.PositionLabel(position, FormatGrading.Standard) ?? position;
        }

        /// <summary>The condition as text, e.g. "EBIT >= 1.000" for a lower bound of 1000.</summary>
        public static string ToFormula(this ICustomCondition c, DefaultPositionCall call, IFormatProvider format)
        {
            var op = c.COperator == ConditionOperator.Untergrenze ? ">=" : c.COperator == ConditionOperator.Obergrenze ? "<=" : "?";
            var left = call.Call(c.Position);
            if (!string.IsNullOrEmpty(c.Position2) && c.Faktor != 0) left += string.Format(format, " - {0:0.##} * {1}", c.Faktor, call.Call(c.Position2));
            return string.Format(format, "{0} {1} {2:default}", left, op, c.Add);
        }
    }

    /// <summary>A condition checked for use: without a position it gets operator NONE.</summary>
    public class ValidatedCustomCondition
    {
        public ValidatedCustomCondition(ICustomCondition condition)
        {
            Condition = condition;
            COperator = condition == null || string.IsNullOrEmpty(condition.Position) ? CustomCondition.ConditionOperator.NONE : condition.COperator;
            Name = (condition as Zielposition)?.ConditionName ?? condition?.Position;
        }

        public ICustomCondition Condition { get; }
        public CustomCondition.ConditionOperator COperator { get; }
        public string Name { get; }

        /// <summary>true when the period's values break the condition (position minus Faktor * Position2 on the wrong side of Add).</summary>
        public bool Broken(Evdavik.Properties.PropertyProvider period)
        {
            var v = period[Condition.Position];
            if (!string.IsNullOrEmpty(Condition.Position2) && Condition.Faktor != 0) v -= Condition.Faktor * period[Condition.Position2];
            if (double.IsNaN(v)) return false;
            return COperator == CustomCondition.ConditionOperator.Untergrenze ? v < Condition.Add
                 : COperator == CustomCondition.ConditionOperator.Obergrenze && v > Condition.Add;
        }
    }

    /// <summary>
    /// Checks the conditions in every simulated period and counts the runs that break each of them
    /// and any of them (the total, named CreateTotalAs); Probability gives the breach shares.
    /// </summary>
    public class CustomConditionEffect : Effect
    {
        readonly ValidatedCustomCondition[] m_conditions;
        readonly string m_abort;
        int[] m_broken;
        int m_brokenTotal, m_checked;

        /// <param name="conditions">the validated conditions (other entries are ignored)</param>
        public CustomConditionEffect(System.Collections.Generic.IEnumerable<object> conditions, string abortCondition)
        {
            m_conditions = conditions?.OfType<ValidatedCustomCondition>().ToArray() ?? new ValidatedCustomCondition[0];
            m_abort = abortCondition;
            m_broken = new int[m_conditions.Length];
            Name = "CustomConditionEffect";
        }

        public string CreateTotalAs { get; set; }
        public string AbortCondition => m_abort;

        /// <summary>Share of checked periods that broke condition i (i = -1: any condition).</summary>
        public double Probability(int i) => m_checked == 0 ? double.NaN : (i < 0 ? m_brokenTotal : m_broken[i]) / (double)m_checked;

        public override IAction CreateStagedAction(ActionCreateParam param) => param.stage != StageID.aborted ? new CheckAction(this, param.CreateCompetence()) : null;

        void Check(Evdavik.Properties.PropertyProvider period)
        {
            var any = false;
            for (int i = 0; i < m_conditions.Length; i++)
                if (m_conditions[i].Broken(period)) { m_broken[i]++; any = true; }
            if (any) m_brokenTotal++;
            m_checked++;
        }

        private sealed class CheckAction : IAction
        {
            readonly CustomConditionEffect m_effect;
            readonly Competence m_competence;
            public CheckAction(CustomConditionEffect effect, Competence competence) { m_effect = effect; m_competence = competence; }
            ICompetence IAction.Competence => m_competence;
            void IAction.Action(ActionParameter param) { lock (m_effect) m_effect.Check(param.simperiod); }
            void IAction.Initialize(ActionParameter param) { }
        }
    }
}
