using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

namespace Evdavik.Survey
{
	/// <summary>
	/// The survey page (node type "Survey"): the answer grid (SurveyControl) of the catalogue survey
	/// named by Condition (node switch; the first survey without it). Its answers are kept in the
	/// document's results member, in the SurveyObject of that survey, added on first showing.
	/// </summary>
	[Node("Survey", "Standortanalyse")]
	public class SurveyNode : FormNode
	{
		public string Condition;
		SurveyControl m_form;
		SurveyFolder Root => SurveyExtension.Katalog.surveys.FirstOrDefault(x => Condition == null || x.SurveyCondition == Condition);

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new SurveyControl { Dock = DockStyle.Fill };
				m_form.SetData(SurveyExtension.Katalog, Root, null);
			}
			return m_form;
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			var root = Root;
			var results = new SafeWrap<SurveyResults>(m_document, "NORLEBEX.Survey").Content;
			var survey = results.objects.FirstOrDefault(x => x.Condition == root.SurveyCondition);
			if (survey == null) results.objects.Add(survey = new SurveyObject { Condition = root.SurveyCondition, Label = root.label, Weight = root.weight });
			m_form.SetAnswer(survey.answers);
		}
	}
}
