/*
 * Registers the survey extension and has it auto-create a SurveyResults member under the key
 * "NORLEBEX.Survey". The static Katalog property returns the SurveyDefinition stored in the
 * central catalog under that same key.
 */
using System.Windows.Forms;
using Evdavik.Controls;
using Evdavik.Documents;
//using Evdavik.Documents.Data;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using Evdavik.TGV;

namespace Evdavik.Survey
{
	[Extension("Survey", "Standortanalyse")]
	[ConfigFile("NORLEBEX.Survey", "Standortanalyse", typeof(Evdavik.Survey.SurveyDefinition))]
	public class SurveyExtension : Documents.Extension
	{
		public SurveyExtension()
			: base()
		{
			m_DisplayName = "Survey";
			AddSpecification(new MemberSpecification("NORLEBEX.Survey", typeof(Evdavik.Survey.SurveyResults), "Survey") { AutoCreate = true });
		}

		public static SurveyDefinition Katalog
		{
			get
			{
				// The key matches the one in the ConfigFile attribute and the member
				// specification.
				return Central.Instance.Catalog().Get<SurveyDefinition>("NORLEBEX.Survey");
			}
		}
	}
}
