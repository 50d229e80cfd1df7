namespace norlebex.UWert
{
	/// <summary>
	/// The order must match the m_choices in EKKRoot, because choices are cast by index.
	/// </summary>
	public enum EKZinsTyp
    {
		manuell, Eigenkapitalkosten = manuell, autonom, wertorientiert, beta, rating,
		// 077 (restructuring second run): the rate is applied to the risk amount by WACCRisikoadjustiert itself
		risikoadjustierteVorsteuerKapitalrendite = manuell
	}
}
