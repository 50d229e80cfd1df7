/*
 * Checks that answers and remarks set on a questionnaire form reach the rating object when the
 * node reads its form back. A nested node subclass supplies a fixed two-question catalogue and
 * exposes the node's answers and its form. The test constructor registers design-time strings as
 * the translator before any node is built. The test creates the node's control before it sets
 * answers on the form.
 */
using System.Windows.Forms;
using Evdavik;
using norlebex.BankBranche;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>Bank/industry rating questionnaire (039 BankBranche): answers go from the form into the rating.</summary>
    public class BankBrancheTests
    {
        class Fragebogen : FragenNode
        {
            /// <summary>
            /// Two questions with two options each; the test answers question 1 with option 1 and
            /// leaves question 2 unanswered.
            /// </summary>
            public static readonly Branchenfragenkatalog Katalog = new Branchenfragenkatalog
            {
                fragen = new[]
                {
                    new BranchenFrage { nr = 1, titel = "Marktstellung", text = "Wie ist die Marktstellung?", options = new[] { new branchenoption { text = "gut" }, new branchenoption { text = "schlecht" } } },
                    new BranchenFrage { nr = 2, titel = "Kunden", text = "Wie viele Kunden?", options = new[] { new branchenoption { text = "viele" }, new branchenoption { text = "wenige" } } },
                }
            };
            protected override Branchenfragenkatalog katalog => Katalog;
            public rating Antworten { get => antworten; set => antworten = value; }
            public WQCtrl.WQForm Form => form;
        }

        public BankBrancheTests()
        {
            Central.Instance.Set(Sole.Translator, (ILocalizeString)new Evdavik.GlobalRes.DesignTimeStrings());
        }

        [Fact]
        public void QuestionnaireWritesAnswersAndRemarksIntoTheRating()
        {
            var node = new Fragebogen { Antworten = new rating() };
            node.control();
            node.Form.set_antwort("1", 1);
            node.Form.set_remark("1", "kaum Konkurrenz");

            // FromForm copies the form's answers and remarks into Antworten, where Find looks them
            // up by question number.
            node.FromForm();

            Assert.Equal(1, node.Antworten.Find(1).antwort);
            Assert.Equal("kaum Konkurrenz", node.Antworten.Find(1).remark);
            // an unanswered question is stored as -1
            Assert.Equal(-1, node.Antworten.Find(2).antwort);
        }
    }
}
