namespace norlebex.BankBranche
{
	/// <summary>
	/// One question of the bank/industry rating questionnaire: the questionnaire control WQControl
	/// with its choices and a one-line remark field (FragenNode stores answer and remark).
	/// </summary>
	public class FormFrage : WQCtrl.WQControl
	{
		public FormFrage(string id, string nrtext, string titel, string comment) : base(id, nrtext, titel, comment)
		{
			RemarkLines = 1;
		}
	}
}
