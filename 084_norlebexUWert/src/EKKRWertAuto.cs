namespace norlebex.UWert
{
	/// <summary>Cost of equity from a reference company (autonomous or value-oriented financing, by which of uw's data sets it is given); the equity ratio is the target ratio ZEQ or, with ZEQAnpassen, the year's ratio.</summary>
	public class EKKRWertAuto : IEKK
	{
		protected readonly EKKRData ekkr;
		protected readonly UnternehmenswertParameter uw;

		public EKKRWertAuto(UnternehmenswertParameter uw,EKKRData data)
		{
			ekkr = data;
			this.uw = uw;
		}

		public double AutonomeFinanzierung(double zeq)
		{
			// Closed form for autonomous financing; zeq must not be zero.
			return (((ekkr.EKQReference) * (((uw.fremdkapitalzins) * (-1 + zeq) * (-1 + uw.Steuersatz2) + 1)) * (ekkr.EKKReference) - ((uw.fremdkapitalzins) * ((zeq) - (ekkr.EKKReference)) * (-1 + (uw.fremdkapitalzins) * (-1 + uw.Steuersatz2)))) / (1 + (-1 + uw.Steuersatz2) * (-1 + ekkr.EKQReference) * uw.fremdkapitalzins) / (zeq));
		}

		public double WertorientierteFinanzierung(double zeq)
		{
			// Closed form for value-oriented financing; also divides by zeq.
			return ((ekkr.EKQReference) * (uw.fremdkapitalzins) * (uw.Steuersatz2) * (zeq) * (ekkr.EKKReference) + (1 - uw.fremdkapitalzins * (-1 + uw.Steuersatz2)) * (((ekkr.EKQReference) * (ekkr.EKKReference)) + ((uw.fremdkapitalzins) * ((zeq) - (ekkr.EKKReference))))) / (zeq) / (1 - ((uw.fremdkapitalzins) * (-1 + uw.Steuersatz2)) + (ekkr.EKQReference) * (uw.fremdkapitalzins) * (uw.Steuersatz2));
		}

		public double Eigenkapitalkosten(IEKKParameter param)
		{
			double zeq = ekkr.ZEQAnpassen ? param.eigenkapitalquote : ekkr.ZEQ;
			return ekkr == uw.wertorientiert ? WertorientierteFinanzierung(zeq) : AutonomeFinanzierung(zeq);
		}

		EKKParameterRequested IEKK.ParameterRequested() => ParameterRequested;

		public EKKParameterRequested ParameterRequested
		{
			get
			{
				// Without ZEQ adjustment only the first year's parameters are requested.
				if (!ekkr.ZEQAnpassen) return EKKParameterRequested.FirstYear;
				return EKKParameterRequested.CurrentYear;
			}
		}
	}
}
