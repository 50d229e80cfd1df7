/*
 * Tests survey scoring and the survey grid against a small inline definition. It has one scale
 * split at 4, choices worth 2 and 8, two significance levels, and survey S. In S, folder F1 (Q1,
 * Q2) has weight 1 and folder F2 (Q3) has weight 3. The first test scores one answered object and
 * the total of the results. The second loads answers into SurveyControl twice and checks both the
 * stored answers and the checked choice cells.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Survey;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>082 Evdavik.Survey: an answered survey and its results.</summary>
	public class SurveyTests
	{
		/// <summary>
		/// Choice indexes follow the order here: index 0 is schlecht (2), index 1 is gut (8).
		/// </summary>
		const string Katalog = @"<SurveyDefinition>
  <scale name='Ampel'><class min='0' max='4' rating='rot' /><class min='4' max='10' rating='gruen' /></scale>
  <choice text='schlecht' value='2' /><choice text='gut' value='8' />
  <significance label='hoch' value='2' /><significance label='normal' value='1' />
  <survey id='S' label='Standort' SurveyCondition='A'>
    <folder id='F1' label='Lage' weight='1'><question id='Q1' /><question id='Q2' /></folder>
    <folder id='F2' label='Markt' weight='3'><question id='Q3' /></folder>
  </survey>
</SurveyDefinition>";

		[Fact]
		public void AnsweredSurveyGivesWeightedScoreAndRating()
		{
			var def = (SurveyDefinition)new XmlSerializer(typeof(SurveyDefinition)).Deserialize(new StringReader(Katalog));
			var obj = new SurveyObject { Condition = "A", Label = "Werk 1" };
			// Q1 is gut at significance 2; Q2 and Q3 are schlecht and set no significance, which
			// the score below counts as 1.
			obj.answers.answers["Q1"] = new SurveyAnswer { id = "Q1", value = def.IndexToChoice(1), significance = 2 };
			obj.answers.answers["Q2"] = new SurveyAnswer { id = "Q2", value = def.IndexToChoice(0) };
			obj.answers.answers["Q3"] = new SurveyAnswer { id = "Q3", value = def.IndexToChoice(0) };
			var results = new SurveyResults();
			results.objects.Add(obj);

			// Lage: (2*8 + 1*2)/3 = 6, Markt: 2; folder weights 1:3 give 0.25*6 + 0.75*2 = 3
			Assert.Equal(3, obj.Score(def), 9);
			// A score of 3 falls in the class from 0 to 4, so the rating is rot.
			Assert.Equal("rot", def.scales[0].Classify(obj.Score(def)).rating);
			// on the qualitative rating's points, the best choice (8) 9, the worst (2) 155: 9 + 146*(8-3)/6
			Assert.Equal(9 + 146 * 5 / 6.0, results.Total(def), 9);
		}

		/// <summary>The survey page loaded with Q1 answered "gut", then with Q1 "schlecht": the other rows' cleared comments add no answers,
		/// and only the loaded choice shows as checked.</summary>
		[Fact]
		public void LoadedAnswersAreKeptAsStoredAndShowOneChoice()
		{
			var def = (SurveyDefinition)new XmlSerializer(typeof(SurveyDefinition)).Deserialize(new StringReader(Katalog));
			var control = new SurveyControl();
			control.SetData(def, def.surveys[0], null);
			// Creates the control and its children without showing it, before answers are loaded
			// into the grid.
			control.CreateControl();
			var answers = new SurveyAnswers();
			answers.answers["Q1"] = new SurveyAnswer { id = "Q1", value = def.IndexToChoice(1) };
			control.SetAnswer(answers);
			// Loading must not write answers back: the rows of Q2 and Q3 must not add entries.
			Assert.Equal(new[] { "Q1" }, answers.answers.Keys);
			// The same answer object is changed and loaded again, so the previously checked X1
			// cell has to be cleared.
			answers.answers["Q1"].value = def.IndexToChoice(0);
			control.SetAnswer(answers);
			// Rows are matched by the value in their qid cell; X0 and X1 hold the check state of
			// choice indexes 0 and 1.
			var row = control.Controls.OfType<DataGridView>().Single().Rows.Cast<DataGridViewRow>().Single(r => "Q1".Equals(r.Cells["qid"].Value));
			Assert.Equal(new object[] { true, false }, new[] { row.Cells["X0"].Value, row.Cells["X1"].Value });
		}
	}
}
