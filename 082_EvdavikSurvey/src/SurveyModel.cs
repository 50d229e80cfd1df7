using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Survey
{
	// The survey ("Standortanalyse") data model: the catalogue definition (config file
	// "NORLEBEX.Survey"), the answers per question and the results member of a document.

	/// <summary>The catalogue definition: rating scales, answer choices, significances and the surveys.</summary>
	public class SurveyDefinition
	{
		[XmlElement("scale")] public SurveyScale[] scales { get; set; } = new SurveyScale[0];
		[XmlElement("choice")] public SurveyChoice[] choices { get; set; } = new SurveyChoice[0];
		[XmlElement("significance")] public SurveySignificance[] significances { get; set; } = new SurveySignificance[0];
		[XmlElement("survey")] public SurveyFolder[] surveys { get; set; } = new SurveyFolder[0];

		/// <summary>Index of the choice with this value; -1 for none.</summary>
		public int ChoiceToIndex(double? value) => Array.FindIndex(choices, c => c.value == value);
		public double? IndexToChoice(int index) => index >= 0 && index < choices.Length ? choices[index].value : (double?)null;
	}

	public class SurveyChoice
	{
		[XmlAttribute] public string text { get; set; }
		[XmlAttribute] public string color { get; set; }
		[XmlAttribute] public double value { get; set; }
	}

	public class SurveySignificance
	{
		[XmlAttribute] public string label { get; set; }
		[XmlAttribute] public double value { get; set; }
	}

	/// <summary>A rating scale: the first class whose range [min, max] holds a value gives its rating.</summary>
	public class SurveyScale
	{
		[XmlAttribute] public string name { get; set; }
		[XmlElement("class")] public SurveyScaleClass[] classes { get; set; } = new SurveyScaleClass[0];
		public SurveyScaleClass Classify(double value) => classes.FirstOrDefault(c => value >= c.min && value <= c.max);
	}

	public class SurveyScaleClass
	{
		[XmlAttribute] public double min { get; set; }
		[XmlAttribute] public double max { get; set; }
		[XmlAttribute] public string rating { get; set; }
	}

	/// <summary>
	/// A question or folder. Its result is Zähler/Nenner; its weight among its siblings is the
	/// significance answered for it, else its configured weight.
	/// </summary>
	public abstract class SurveyItem
	{
		[XmlAttribute] public string id { get; set; }
		[XmlAttribute] public string label { get; set; }
		[XmlAttribute] public double weight { get; set; } = 1;

		public double Weight(SurveyAnswers answers)
		{
			SurveyAnswer ans = null;
			if (answers != null && id != null && answers.answers.TryGetValue(id, out ans) && ans.significance > 0) return ans.significance;
			return weight;
		}
		/// <param name="n">number of items in the parent folder (0 for the root)</param>
		public abstract double Zähler(SurveyAnswers answers, int n);
		public abstract double Nenner(SurveyAnswers answers, int n);
	}

	/// <summary>A question: its result is the value of the chosen answer; unanswered it counts nothing (Nenner 0).</summary>
	public class SurveyQuestion : SurveyItem
	{
		double? Value(SurveyAnswers answers)
		{
			SurveyAnswer ans = null;
			return answers != null && answers.answers.TryGetValue(id, out ans) ? ans.value : null;
		}
		public override double Zähler(SurveyAnswers answers, int n) => Value(answers) ?? 0;
		public override double Nenner(SurveyAnswers answers, int n) => Value(answers).HasValue ? 1 : 0;
	}

	/// <summary>
	/// A folder of folders and questions; its result is the weighted mean of the results of its
	/// answered items (weights as in Weight). A survey of the catalogue is a root folder with a SurveyCondition.
	/// </summary>
	public class SurveyFolder : SurveyItem
	{
		[XmlAttribute] public string SurveyCondition { get; set; }
		[XmlElement("folder")] public SurveyFolder[] folders { get; set; }
		[XmlElement("question")] public SurveyQuestion[] questions { get; set; }

		public IEnumerable<SurveyItem> Items() =>
			(folders ?? new SurveyFolder[0]).Cast<SurveyItem>().Concat(questions ?? new SurveyQuestion[0]);

		public override double Zähler(SurveyAnswers answers, int n)
		{
			int count = Items().Count();
			return Items().Where(x => x.Nenner(answers, count) != 0)
				.Sum(x => x.Weight(answers) * x.Zähler(answers, count) / x.Nenner(answers, count));
		}
		public override double Nenner(SurveyAnswers answers, int n)
		{
			int count = Items().Count();
			return Items().Where(x => x.Nenner(answers, count) != 0).Sum(x => x.Weight(answers));
		}

		/// <summary>The item with this id below this folder and the folder holding it; null if none.</summary>
		public SurveyItem FindItem(string id, out SurveyFolder parent)
		{
			parent = null;
			foreach (var item in Items())
			{
				if (item.id == id) { parent = this; return item; }
				var sub = (item as SurveyFolder)?.FindItem(id, out parent);
				if (sub != null) return sub;
			}
			return null;
		}

		/// <summary>The items of the folder with this id (this one or below), empty if none.</summary>
		public IEnumerable<SurveyItem> FindChilds(string parent, out SurveyFolder folder)
		{
			SurveyFolder dummy;
			folder = parent == id ? this : FindItem(parent, out dummy) as SurveyFolder;
			return folder?.Items() ?? Enumerable.Empty<SurveyItem>();
		}

		/// <summary>Sum of the weights of the items of the folder with this id.</summary>
		public double WeightSum(string parent, SurveyAnswers answers)
		{
			SurveyFolder folder;
			return FindChilds(parent, out folder).Sum(x => x.Weight(answers));
		}
	}

	public class SurveyAnswer
	{
		[XmlAttribute] public string id { get; set; }
		public double? value { get; set; }
		[XmlAttribute] public double significance { get; set; }
		[XmlAttribute] public string comment { get; set; }
	}

	/// <summary>The answers of one survey by question/folder id.</summary>
	public class SurveyAnswers
	{
		[XmlIgnore] public Dictionary<string, SurveyAnswer> answers { get; } = new Dictionary<string, SurveyAnswer>();

		[XmlElement("answer")]
		public SurveyAnswer[] Items
		{
			get { return answers.Values.ToArray(); }
			set { answers.Clear(); foreach (var a in value ?? new SurveyAnswer[0]) answers[a.id] = a; }
		}
	}
}
