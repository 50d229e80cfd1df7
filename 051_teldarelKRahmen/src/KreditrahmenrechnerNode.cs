/*
 * Shows the credit-line calculator form for the current document and fills it from the first plan
 * statement. OnSetDocument binds the plan data and the Kreditrahmen member, which control() needs
 * when it first builds the form. ToForm then writes both maximum amounts into the form, and a
 * value chosen in the form comes back through Usevalue into the plan parameters.
 */
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Controls;
using teldarel.data;
using Evdavik.Aggr;
using System.Windows.Forms;

namespace teldarel.KRahmen
{
	[NodeAttribute("KRahmen", "Kreditrahmen-Rechner")]
	[HelpAttribute("A1a.html")]
	public class KreditrahmenrechnerNode : PrintableNode, IRendering
	{
		private FormKreditrahmenRechner form;
        RDoc data;
        SafeWrap<Kreditrahmen> kr;

		public override Control control()
		{
			// The form is built once per node and later calls return the same instance, so the
			// handler and transferer are attached only once.
			if (form == null)
			{
				form = new FormKreditrahmenRechner();

                form.UseValue += new FormKreditrahmenRechner.UseValueEventHandler(Usevalue);

                m_transfer = form.CreateTransferer(kr.Content);
			}

			return form;
		}
        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(new ReportKreditrahmen(), this);
        }
        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            this.data = new RDoc(m_document);
            kr = new SafeWrap<Kreditrahmen>(m_document, KR.Kreditrahmen);
        }

        public void SetData(Paragraph ri)
        {
            ((ReportKreditrahmen)ri[0]).SetData(m_document);
        }

        public override void ToForm()
        {
            base.ToForm();

            // Only the first plan is used; with none, planung is cleared and the amount text boxes
            // keep their previous text.
            if (data.planungen.Length > 0)
            {
                form.formatstring = data.currency;
                form.planung = data.planungen[0];
                // Both figures are shown unclamped, unlike the template functions, so a negative
                // weighted sum appears as negative.
                form.MaxKreditrahmen2.Text = form.formatstring.Format(kr.Content!.Verschuldung(form.planung));
                form.MaxKreditrahmen1.Text = form.formatstring.Format(kr.Content!.Sicherheit(form.planung));
            }
            else
            {
                form.planung = null;
            }
        }

        protected void Usevalue(double value)
        {
            var p = data.planparameter;
            p.maxkreditrahmen = value;
            if (m_document.Member.ContainsKey("NORLEBEX.Kreditrahmen"))
            {
                var m = m_document["NORLEBEX.Kreditrahmen"];
                // Reflection keeps this code independent of the NORLEBEX type; the value is
                // written only if the field exists and is a double.
                var f = m?.GetType().GetField("StandardKreditrahmen");
                if (f?.FieldType == typeof(double))
                {
                    f.SetValue(m, value);
                }
            }
        }        

    }

}
