namespace norlebex.Holding
{
	public class AlternativeBuendel
	{
		public int DocumentFromAlternative(int alternative)
		{
			// Throws DivideByZeroException if AlternativePerDocument is zero; e.g. 7 / 3 gives 2.
			return alternative / AlternativePerDocument;
		}

		public int TotalAlternativen(int documents)
		{
			return documents * AlternativePerDocument;
		}

		public int AlternativePerDocument = 1;
	}
}
