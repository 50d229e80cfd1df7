/*
 * Presents the diversified risk quantity as a workflow step. GetWorkflow declares its four inputs
 * and the double output "DivRisikomenge". Formula renders a symbolic form whose shape depends on
 * the description flags.
 */
using Investigator;
using System;

namespace norlebex.UWert
{
	public class DivRisikomenge : IMill, IMath
	{
		protected readonly UnternehmenswertParameter u;
		protected readonly Evdavik.Documents.IDocument doc;
		const int alternative = 0;

		public DivRisikomenge(UnternehmenswertParameter u,Evdavik.Documents.IDocument doc)
		{
			this.u = u;
			this.doc = doc;
		}

		string IMath.Formula(DescriptionType type, NamedMathParameters param, Supplys supplies)
		{
			if (type.HasFlag(DescriptionType.Symbolic))
			{
				// Error is tested before Short, so a type carrying both gets the compact
				// R-with-subscript form.
				if (type.HasFlag(DescriptionType.Error)) return string.Format("<offset><base>R</base><sub>{0}</sub></offset>({1})", UWDescription.Diversifikationsfaktor.Formula(type, param, supplies), UWDescription.zahlung.Formula(type, param, supplies));
				else if (type.HasFlag(DescriptionType.Short))
				{
					// The Short form builds a new Risikomengen over alternative 0 with the
					// planning phase included and uses its one-year description.
					UWDocument doc = new UWDocument(this.doc);
					Risikomengen i = new Risikomengen(doc, doc.SimResultAlternative(alternative), false);
					return i.DescriptionEinjährig(type,UWDescription.zahlung.Formula(DescriptionType.Full,param,supplies));
				}
				else if (type.HasFlag(DescriptionType.ValueType)) return "RRR";
			}
			// A type without Symbolic, or with Symbolic but none of Error, Short or ValueType,
			// ends here.
			throw new NotSupportedException();
		}

		void IMill.GetWorkflow(Workflow w, Supplys supply)
		{
			w.AddInput(UWDescription.Niveau);
			w.AddInput(UWDescription.risikomass);
			w.AddInput(UWDescription.Diversifikationsfaktor);
			w.AddInput(UWDescription.zahlung);
			w.AddOutput(new Requirement("DivRisikomenge", typeof(double), ExpectedSource.Result));
		}

		string IMill.Name { 
			get { return "DivRisikomenge"; }
			set { throw new NotSupportedException(); }
		}
	}
}
