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
	/// their score weighted by the survey weights, e.g. weights 2 and 1 with scores 6 and 3 give 5.
	/// </summary>
	public class SurveyResults
	{
		[XmlElement("object")] public List<SurveyObject> objects { get; set; } = new List<SurveyObject>();

		/// <summary>0 without surveys; NaN when all weights are 0. Scores against def, default the catalogue.</summary>
		public double Total(SurveyDefinition def = null)
		{
			if (objects == null || objects.Count == 0) return 0;
			def = def ?? SurveyExtension.Katalog;
			var weights = objects.Sum(o => o.Weight);
			return objects.Sum(o => o.Weight / weights * o.Score(def));
		}
	}
}
