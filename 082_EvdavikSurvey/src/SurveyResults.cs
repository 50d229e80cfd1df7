using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Survey
{
	// Fuller copy of 032_norlebex/src/Evdavik/Survey/SurveyResults.cs (that one stays out of the build).

	/// <summary>
	/// One answered survey ("Standortanalyse") of the document: which survey of the catalogue
	/// (Condition), its label, its weight among all surveys, the uprofil it belongs to and its answers.
	/// </summary>
	public class SurveyObject
	{
		[XmlAttribute] public string Condition { get; set; }
		[XmlAttribute] public string Label { get; set; }
		[XmlAttribute] public double Weight { get; set; } = 1;
		[XmlAttribute] public string uprofil { get; set; }
		public SurveyAnswers answers { get; set; } = new SurveyAnswers();

		/// <summary>
		/// The score as the survey report computes it: the folder results of the first catalogue
		/// survey matching Condition, weighted by the folders' shares of their weight sum; 0 without a match.
		/// </summary>
		public double Score(SurveyDefinition def)
		{
			var root = def.surveys.FirstOrDefault(x => x.SurveyCondition == Condition);
			if (root == null || root.folders == null) return 0;
			double totalweights = root.folders.Sum(x => x.weight);
			int n = root.folders.Length;
			return root.folders.Sum(f => f.weight / totalweights * f.Zähler(answers, n) / f.Nenner(answers, n));
		}
	}

	/// <summary>
	/// The survey results of a document (member "NORLEBEX.Survey"): the answered surveys; Total is
	/// their score weighted by the survey weights (weights 2 and 1 with scores 6 and 3 give 5) on the
	/// points 9..155 that the qualitative rating (032 QualitativesRating) maps onto its 1 (best) .. 5.
	/// </summary>
	public class SurveyResults
	{
		[XmlElement("object")] public List<SurveyObject> objects { get; set; } = new List<SurveyObject>();

		/// <summary>
		/// NaN without surveys (no rating, as for a survey without answers) and when all weights are 0. Scores against
		/// def, default the catalogue; the best choice's value gives 9, the worst's 155 (choices 1..3: score 3 gives 9, 2 gives 82).
		/// </summary>
		public double Total(SurveyDefinition def = null)
		{
			if (objects == null || objects.Count == 0) return double.NaN;
			def = def ?? SurveyExtension.Katalog;
			var weights = objects.Sum(o => o.Weight);
			double best = def.choices.Max(c => c.value), worst = def.choices.Min(c => c.value);
			return 9 + 146 * (best - objects.Sum(o => o.Weight / weights * o.Score(def))) / (best - worst);
		}
	}
}
