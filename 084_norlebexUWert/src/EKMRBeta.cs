/*
 * Cost of equity from the document's beta data; the passed parameter plays no part.
 */
namespace norlebex.UWert
{
	public class EKMRBeta : EKMRDoc, IEKK
	{
        public EKMRBeta(UnternehmenswertParameter uw) : base(uw,uw.beta)
        {
        }

        public double Eigenkapitalkosten(IEKKParameter param)
		{
			return this.EKKBeta();
		}

		public EKKParameterRequested ParameterRequested()
		{
			return EKKParameterRequested.none;
		}
	}
}
