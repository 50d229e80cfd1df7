/*
 * Shows a question catalog as an editable form and copies answers between that form and a rating
 * held in the document. control builds the form only once, and Activate, ToForm and FromForm then
 * use it, so control must be called first. OnSetDocument loads the answers through memberitem, and
 * subclasses supply the catalog.
 */
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Nodes;
using teldarel.data;
using Evdavik.Render;
using Evdavik.BaseCtrl;
using Services = Evdavik.Services;

namespace norlebex.BankBranche
{
	public abstract class FragenNode : PrintableParentNode
	{
		protected WQCtrl.WQForm form;
		protected rating antworten;
		protected DocMbr<rating> memberitem;

		protected abstract Branchenfragenkatalog katalog { get; }

		protected FragenNode()
		{
		}

		public override void Activate()
		{
			form.DoLayout();
			form.PerformLayout();
			form.Parent.PerformLayout(form, "Bounds");
		}

		public override Control control()
		{
			if (form == null) {
				form = new WQCtrl.WQForm();
				if (Nodes.Count > 0)
					form.NextNode = Nodes[0];
				form.SuspendLayout();
				var catalog = Services._CentralServices.Translator(Central.Instance);

				form.ProceedText = catalog["BB.ToOverview"];
				// Questions are added in reverse index order. Each one gets an extra choice -1
				// with no text, placed before its options, which are numbered from 0.
				for (int i = katalog.fragen.Length - 1; i >= 0; i--) {
					BranchenFrage fr = katalog.fragen[i];
					var c = new FormFrage(
						fr.nr.ToString(),
						string.Format(catalog["BB.Frage"], fr.nr),
						fr.titel,
						fr.text);
					c.Titel.BackColor = BaseColors.Background;
					c.comment.BackColor = BaseColors.ContrastBackground;
					int opt = 0;
					c.AddChoice(-1, -1, null);
					foreach (branchenoption op in fr.options) {
						c.AddChoice(opt, opt, op.text);
						opt++;
					}
					c.InitChoices();
					c.Width = form.ClientSize.Width;
					form.Controls.Add(c);
				}
				form.Dock = DockStyle.Fill;
				form.AutoScroll = true;
				form.ResumeLayout(true);
			}
			return form;
		}

		public override void FromForm()
		{
			foreach (BranchenFrage fragen in katalog.fragen) {
				string nr = fragen.nr.ToString();
				branchenantwort ba = antworten.Find((int)fragen.nr, true);
				// An unanswered question comes back as null and is stored as -1, which matches the
				// empty choice. Find is called with true here, while ToForm passes false and
				// handles a null result.
				ba.antwort = form.get_antwort(nr) ?? -1;
				ba.remark = form.get_remark(nr);
			}
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			antworten = m_document.Get(memberitem);
		}

		public override void ToForm()
		{
			foreach(BranchenFrage fragen in katalog.fragen) {
				string nr = fragen.nr.ToString();
				branchenantwort ba = antworten.Find((int)fragen.nr, false);
				if (ba != null) {
					form.set_antwort(nr, ba.antwort);
					form.set_remark(nr, ba.remark);
				} else {
					form.set_antwort(nr, -1);
					form.set_remark(nr, string.Empty);
				}
			}
		}
	}
}
