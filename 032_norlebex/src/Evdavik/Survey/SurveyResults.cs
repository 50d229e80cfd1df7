using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Survey
{
	/// <summary>
	/// One answered survey ("Standortanalyse") of the document: which survey of the catalogue
	/// (Condition), its label, its weight among all surveys and its score (the weighted folder
	/// scores, as the survey report computes them).
	/// </summary>
	public class SurveyObject
	{
		[XmlAttribute] public string Condition { get; set; }
		[XmlAttribute] public string Label { get; set; }
		[XmlAttribute] public double Weight { get; set; } = 1;
		[XmlAttribute] public double Score { get; set; }
	}

	/// <summary>
	/// The survey results of a document (member "NORLEBEX.Survey"): the answered surveys; Total is
	/// their score weighted by the survey weights, e.g. weights 2 and 1 with scores 6 and 3 give 5.
	/// </summary>
	public class SurveyResults
	{
		[XmlElement("object")] public List<SurveyObject> objects { get; set; } = new List<SurveyObject>();

		/// <summary>0 without surveys; NaN when all weights are 0.</summary>
		public double Total()
		{
			if (objects == null || objects.Count == 0) return 0;
			var weights = objects.Sum(o => o.Weight);
			return objects.Sum(o => o.Weight / weights * o.Score);
		}
	}
}
