namespace norlebex.UWert
{
	public class EKKRWertAuto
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
