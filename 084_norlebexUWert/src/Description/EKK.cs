/*
 * Describes the equity-cost calculation as workflow mills. Each mill declares the inputs it needs
 * and the ekk output it provides, and some also compute ekk in Run or render it as a formula.
 * EKKRoot is the selection point: the chosen index picks one mill, and mills that need debt costs
 * pull in FKKRoot as a nested step. The two adjusted variants scale the cost of equity with the
 * current equity ratio, starting from reference values.
 */
using System;
using System.Collections.Generic;
using Investigator;
// using Managers.UWert.Oberflaechen;
using Evdavik.TimeSeries;

namespace norlebex.UWert.Description
{
	public class EKKRoot : FactoryMill
	{
		/// <summary>
		/// Registers under the key eigenkapitalzinstyp. The choice names must stay in EKZinsTyp
		/// order because CreateMill casts the index.
		/// </summary>
		public EKKRoot()
			: base("eigenkapitalzinstyp", "EKK", "EKK")
		{
			m_choices = new string[] { "Manuell", "AngepassteEigenkapitalkostenAutonom", "AngepassteEigenkapitalkostenWertorientiert", "Beta", "Rating" };
		}

		/// <summary>
		/// The index is cast to EKZinsTyp, whose values 0 to 4 follow the order of m_choices; e.g.
		/// 3 ("Beta") gives EKKBeta. Any other index gives null.
		/// </summary>
		protected override IMill CreateMill(int choice)
		{
			switch ((EKZinsTyp)choice)
			{
				case EKZinsTyp.manuell: return new EKKManuell();
				case EKZinsTyp.autonom: return new AngepassteEigenkapitalkostenAutonom();
				case EKZinsTyp.wertorientiert: return new AngepassteEigenkapitalkostenWertorientiert();
				case EKZinsTyp.beta: return new EKKBeta();
				case EKZinsTyp.rating: return new EKMRRating();
				default: return null;
			}
		}
	}

	/// <summary>
	/// Declares RLZ, EquityBeta and emr as EKK-group workflow inputs and ekk as the output.
	/// </summary>
	public class EKKBeta : IDynamicMill, IMill
    {
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("RLZ", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EquityBeta", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("emr", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		public void Run(object supply)
		{
		}
	}

	/// <summary>
	/// Declares the same inputs and output as EKKBeta.
	/// </summary>
	public class EKMRBeta : IDynamicMill, IMill
    {
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("RLZ", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EquityBeta", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("emr", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		public void Run(object supply)
		{
		}
	}


	public class EKMRRating : IDynamicMill, IMill, IDescription
	{
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("RLZ", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("PD", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("DevMR", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("emr", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			// fkk comes from an earlier calculation, which the FKKRoot added below provides.
			w.AddInput(new Requirement("fkk", typeof(double), ExpectedSource.PreviousCalculation));

			w.AddMill(new FKKRoot());
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		public void Run(object supply)
		{
		}

		public void Description(DescriptionType type, List<string> content)
		{
			content.Add("ekk = (emr - (1.0 - a) * fkk)/a");
		}

		void IDynamicMill.Run(object supply)
		{
		}
	}

	public class EKKManuell : IMill, IDescription, IMath
	{
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Supplys supply)
		{
			w.AddInput(UWDescription.eigenkapitalkosten);
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		/// <summary>
		/// Copies the manually entered eigenkapitalkosten into ekk unchanged.
		/// </summary>
		public void Run(Supplys supply)
		{
			((ParameterSet)supply)["ekk"] = ((ParameterSet)supply)["eigenkapitalkosten"];
		}

		public void Description(DescriptionType type, List<string> content)
		{
			if (type.HasFlag(DescriptionType.math)) content.Add(Sequences.Index("k", "EK"));
			if (type.HasFlag(DescriptionType.latex)) content.Add("eigenkapitalkosten");
		}

		/// <summary>
		/// Flags are tested in the order math, latex, result, so a combined flag returns the first
		/// match. A result request is formatted as a percentage with one decimal, e.g. 0.085 as
		/// 8.5%, and any other type throws.
		/// </summary>
		string IMath.Formula(DescriptionType type, NamedMathParameters param, Supplys supply)
		{
			if (type.HasFlag(DescriptionType.math)) return Sequences.Index("k", "EK");
			if (type.HasFlag(DescriptionType.latex)) return UWDescription.eigenkapitalkosten.Description(type);
			if (type.HasFlag(DescriptionType.result)) return ((ParameterSet)supply)["eigenkapitalkosten"].ToString("0.0%");
			throw new NotSupportedException();
		}
	}

	public class AngepassteEigenkapitalkostenAutonom : IMill
    {
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("ZEQAnpassen", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("fremdkapitalzins", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("Steuersatz", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("Steuersatz0b", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EKQReference", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EKKReference", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			// The equity ratio comes from an earlier calculation, while the reference pair and the
			// tax inputs are EKK-group workflow inputs.
			w.AddInput(new Requirement("eigenkapitalquote", typeof(double), ExpectedSource.PreviousCalculation));
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		/// <summary>
		/// Let r = fremdkapitalzins, t = Steuersatz * steuersatz0b, q = EKQReference and k =
		/// EKKReference. Then fz = -r(1 - t), GZ = 1 + (1 - t)(1 - q)r, and ekk = A + B /
		/// eigenkapitalquote, so ekk falls as the equity ratio rises. Example with r 0.05, t 0.3, q
		/// 0.4, k 0.1 and ratio 0.5: fz -0.035, GZ 1.021, A about 0.0493, B about 0.0355, ekk about
		/// 0.120.
		/// </summary>
		public void Run(Supplys supply)
		{
			var fz = ((ParameterSet)supply)["fremdkapitalzins"] * (-1 + ((ParameterSet)supply)["Steuersatz"] * ((ParameterSet)supply)["steuersatz0b"]);
			var _GZ = (1.0 + ((-1 + ((ParameterSet)supply)["Steuersatz"] * ((ParameterSet)supply)["steuersatz0b"]) * (-1 + ((ParameterSet)supply)["EKQReference"]) * ((ParameterSet)supply)["fremdkapitalzins"]));
			var _FZ = ((ParameterSet)supply)["fremdkapitalzins"] * (-1 + fz);
			var _A = (((((ParameterSet)supply)["EKQReference"] * ((ParameterSet)supply)["EKKReference"]) * fz) - _FZ) / _GZ;
			var _B = ((((ParameterSet)supply)["EKQReference"] * ((ParameterSet)supply)["EKKReference"]) * (1 - fz) + (((ParameterSet)supply)["EKKReference"] * _FZ)) / _GZ;
			((ParameterSet)supply)["ekk"] = _A + _B / ((ParameterSet)supply)["eigenkapitalquote"];
		}
	}

	public class AngepassteEigenkapitalkostenWertorientiert : IMill
    {
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("ZEQAnpassen", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("fremdkapitalzins", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("Steuersatz", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("Steuersatz0b", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EKQReference", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("EKKReference", typeof(double), ExpectedSource.WorkflowInput) { Group = "EKK" });
			w.AddInput(new Requirement("eigenkapitalquote", typeof(double), ExpectedSource.PreviousCalculation));
			w.AddOutput(new Requirement("ekk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		/// <summary>
		/// Here A = r t k and B = 1 + r(1 - t). C is the A/B-weighted mix of k and r, and D /
		/// eigenkapitalquote adds the leverage term. Example with r 0.05, t 0.3, q 0.4, k 0.1 and
		/// ratio 0.5: A 0.0015, B 1.035, C about 0.0501, D about 0.0349, ekk about 0.120.
		/// </summary>
		public void Run(Supplys supply)
		{
			var _A = ((ParameterSet)supply)["fremdkapitalzins"] * ((ParameterSet)supply)["Steuersatz"] * ((ParameterSet)supply)["steuersatz0b"] * ((ParameterSet)supply)["EKKReference"];
			var _B = 1 - ((ParameterSet)supply)["fremdkapitalzins"] * ((((ParameterSet)supply)["Steuersatz"] * ((ParameterSet)supply)["steuersatz0b"]) - 1);
			var _C = (((_A * ((ParameterSet)supply)["EKKReference"]) + (_B * ((ParameterSet)supply)["fremdkapitalzins"])) / (_A + _B));
			var _D = _B * ((ParameterSet)supply)["EKKReference"] * (((ParameterSet)supply)["EKQReference"] - ((ParameterSet)supply)["fremdkapitalzins"]) / (_A + _B);
			((ParameterSet)supply)["ekk"] = _C + _D / ((ParameterSet)supply)["eigenkapitalquote"];
		}
	}
}
