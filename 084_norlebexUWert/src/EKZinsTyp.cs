namespace norlebex.UWert
{
	/// <summary>
	/// The order must match the m_choices in EKKRoot, because choices are cast by index.
	/// </summary>
	public enum EKZinsTyp
    {
		manuell, autonom, wertorientiert, beta, rating
	}
}
