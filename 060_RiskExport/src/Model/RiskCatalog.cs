/*
 * Plain data objects for report content, with no behavior or validation, so unset reference
 * properties stay null. RiskCatalog nests RiskAnalysisGroup, RiskAnalysis and Risk, and each Risk
 * carries its descriptions, evaluations, a measure and savings. SollUndIst nests groups and
 * elements, and each element pairs one headline row with data rows, as SollUndIstSummary also does
 * at its top level. RelevanceScale splits into a base part and a table of string cells.
 */
using System.Collections.Generic;

namespace RiskExport.Model
{
    /// <summary>
    /// Every field except Title is a TitledParagraph, so each savings figure travels as a heading
    /// plus its text.
    /// </summary>
    internal class Savings
    {
        public string Title { get; set; }
        public TitledParagraph MaximumDamage { get; set; }
        public TitledParagraph Occurence { get; set; }
        public TitledParagraph Damage { get; set; }
        public TitledParagraph InsuranceCost { get; set; }
        public TitledParagraph OwnRisk { get; set; }
        public TitledParagraph Saving { get; set; }
        public TitledParagraph Recommendation { get; set; }
    }

    internal class TitledParagraph
    {
        public string Title { get; set; }
        public string Content { get; set; }
    }

    internal class RelevanceScale
    {
        public RelevanceScaleBase RelevanceScaleBase { get; set; }
        public RelevanceScaleData RelevanceScaleData { get; set; }
    }

    internal class RelevanceScaleBase
    {
        public string BaseSize { get; set; }
        public string ReferenceValue { get; set; }
        public bool Visible { get; set; }
    }

    internal class RelevanceScaleData
    {
        /// <summary>
        /// Headline and each row's Cells are separate string arrays, and nothing here makes their
        /// lengths agree.
        /// </summary>
        public string[] Headline { get; set; }
        public RelevanceScaleDataRow[] Rows { get; set; }
        public bool PercentColumnVisible { get; set; }
    }

    internal class RelevanceScaleDataRow
    {
        public string[] Cells { get; set; }
    }

    internal class SollUndIstSummary
    {
        public SollUndIstHeadline Headline { get; set; }
        public SollUndIstData[] Data { get; set; }
    }

    internal class Measure
    {
        public string Title { get; set; }
        /// <summary>
        /// KeyValuePair is a struct, so an unset Kind, Status or Description is a pair with a null
        /// Key and Value, never null itself.
        /// </summary>
        public KeyValuePair<string, string> Kind { get; set; }
        public KeyValuePair<string, string> Status { get; set; }
        public KeyValuePair<string, string> Description { get; set; }
    }

    internal class RiskAnalysis
    {
        public string Title { get; set; }
        public Risk[] Risks { get; set; }
    }

    internal class RiskAnalysisGroup
    {
        public string Title { get; set; }
        public RiskAnalysis[] Elements { get; set; }
    }

    internal class Risk
    {
        public string Title { get; set; }
        public TitledParagraph Description { get; set; }
        public TitledParagraph AdditionalDescription { get; set; }
        public RiskEvaluations RiskEvaluations { get; set; }
        public Measure Measure { get; set; }
        public Savings Savings { get; set; }
    }

    internal class RiskEvaluation
    {
        public string Title { get; set; }
        public string Occurence { get; set; }
        public string Damage { get; set; }
    }

    internal class RiskEvaluations
    {
        public string Title { get; set; }
        public RiskEvaluation[] Evaluations { get; set; }
    }

    internal class SollUndIst
    {
        public string Title { get; set; }
        /// <summary>
        /// Declared as IEnumerable rather than an array, so it may be a lazy sequence that is
        /// evaluated again on each enumeration.
        /// </summary>
        public IEnumerable<SollUndIstGroup> Groups { get; set; }
    }

    internal class SollUndIstData : SollUndIstRow
    {
        public string[] Cells { get; set; }
        /// <summary>
        /// Keeps the source comparison object next to the display strings in Cells.
        /// </summary>
        public teldarel.data.VersicherungSollIstVergleich Comparison { get; set; }
    }

    internal class SollUndIstElement
    {
        public SollUndIstHeadline Title { get; set; }
        public SollUndIstData[] Rows { get; set; }
    }

    internal class SollUndIstGroup
    {
        public string Title { get; set; }
        public SollUndIstElement[] Elements { get; set; }
    }

    internal class SollUndIstHeadline : SollUndIstRow
    {
        public string[] Cells { get; set; }
    }

    /// <summary>
    /// Has no members; it exists only so that headline rows and data rows share one base type.
    /// </summary>
    abstract internal class SollUndIstRow
    {
    }

    internal class RiskCatalog
    {
        public RiskAnalysisGroup[] Groups { get; set; }
    }
}
