/*
 * Describes the debt-cost step as workflow mills chosen through FKKRoot; each mill declares its
 * inputs and writes fkk in Run.
 */
using System;
using Investigator;
using norlebex.UWert.Description;
// using Managers.UWert.Oberflaechen;
using Evdavik.TimeSeries;

namespace norlebex.UWert.Description
{
	public class FKKRoot : FactoryMill
	{
		/// <summary>
		/// Registers under the key fremdkapitalzinstyp with three choices, whose index CreateMill
		/// casts to FKZinsTyp.
		/// </summary>
		public FKKRoot()
			: base("fremdkapitalzinstyp", "FKK", "FKK")
		{
			m_choices = new string[] { "Manuell", "Zinsen", "Kosten" };
		}

		/// <summary>
		/// Zinsen and Kosten both give MittlereFremdkapitalzinsen, so they compute the same fkk.
		/// Any other choice gives null.
		/// </summary>
		protected override IMill CreateMill(int choice)
		{
			switch ((FKZinsTyp)choice)
			{
				case FKZinsTyp.manuell: return new FKKManuell();
				case FKZinsTyp.Zinsen: return new MittlereFremdkapitalzinsen();
				case FKZinsTyp.Kosten: return new MittlereFremdkapitalzinsen();
				default:
					return null;
			}
		}
	}

	public class FKKManuell : IMill, IMath
    {
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Supplys supply)
		{
			w.AddInput(UWDescription.fkzinsen);
			w.AddOutput(new Investigator.Requirement("fkk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		/// <summary>
		/// Copies the manually entered fremdkapitalkosten into fkk as is.
		/// </summary>
		public void Run(Supplys supply)
		{
			((ParameterSet)supply)["fkk"] = ((ParameterSet)supply)["fremdkapitalkosten"];
		}

		/// <summary>
		/// Flags are tested in the order math, latex, result. A result request formats
		/// fremdkapitalzins with one decimal place, e.g. 0.045 as 4.5%, and other types throw.
		/// </summary>
		string IMath.Formula(DescriptionType type, NamedMathParameters param, Supplys supply)
		{
			if (type.HasFlag(DescriptionType.math)) return Sequences.Index("k", "FK");
			if (type.HasFlag(DescriptionType.latex)) return UWDescription.fkzinsen.Description(type);
			if(type.HasFlag(DescriptionType.result)) 
            {
				return ((ParameterSet)supply)["fremdkapitalzins"].ToString("0.0%");
			}
			throw new NotSupportedException();
		}
	}

	public class MittlereFremdkapitalzinsen : IMill, IMath
	{
		public string Name { get; set; }

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Investigator.Requirement("fremdkapitalzins", typeof(double), ExpectedSource.WorkflowInput) { Group = "FKK" });
			w.AddInput(new Investigator.Requirement("ZEQAnpassen", typeof(bool), ExpectedSource.WorkflowInput) { Group = "FKK" });
			w.AddOutput(new Investigator.Requirement("fkk", typeof(double), ExpectedSource.WorkflowOutput));
		}

		/// <summary>
		/// Passes the fremdkapitalzins input through unchanged as fkk.
		/// </summary>
		public void Run(Supplys supply)
		{
			((ParameterSet)supply)["fkk"] = ((ParameterSet)supply)["fremdkapitalzins"];
		}

		/// <summary>
		/// Offers only math and latex output; a result request throws NotSupportedException.
		/// </summary>
		string IMath.Formula(DescriptionType type, NamedMathParameters param, Supplys supplys)
		{
			if (type.HasFlag(DescriptionType.math)) return Sequences.Index("k", "FK");
			if (type.HasFlag(DescriptionType.latex)) return UWDescription.fkzinsen.Description(type);
			throw new NotSupportedException();
		}
	}
}
