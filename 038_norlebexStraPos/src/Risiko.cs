/*
 * Holds one risk with plan, actual and worst-case values, from which the deviation and the
 * weighted delta are derived. RelevanzText turns relevanz 1..5 into a numbered, localized label.
 * Both constructors start Sensitivitaet at 1.
 */
namespace norlebex.StraPos
{
	public class Risiko
	{
		public Risiko()
		{
			Sensitivitaet = 1;
		}
		public Risiko(string nr, string bezeichnung)
		{
			this.nr = nr;
			Bezeichnung = bezeichnung;
			Sensitivitaet = 1;
		}
		public float Abweichung
		{
			get {
				// Gives the share of the way from plan to worst case: plan 100, actual 80, worst
				// 60 gives 20/40 = 0.5. If plan equals worst case, float division yields infinity
				// or NaN.
				return (PlanWert - IstWert) / (PlanWert - worstcase); }
		}
		public float Delta
		{
			get {
				// Actual 80, plan 100, sensitivity 1 gives -20.
				return (IstWert - PlanWert) * Sensitivitaet; }
		}
		public string RelevanzText()
		{
			Evdavik.ILocalizeString T = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			string[] t = new string[5] { "(1) " + T["SPos.Relevanz.1"], "(2) " + T["SPos.Relevanz.2"], "(3) " + T["SPos.Relevanz.3"],
				"(4) " + T["SPos.Relevanz.4"], "(5) " + T["SPos.Relevanz.5"] };
			// Values outside 1..5 give an empty string; all five labels are translated before this
			// check.
			if (relevanz < 1 | relevanz > 5)
				return string.Empty;
			return t[relevanz - 1];
		}

		public string Bezeichnung { get; set; }
		public string nr { get; set; }
		public int relevanz { get; set; }
		public float eintritt { get; set; }
		public float worstcase { get; set; }
		public float PlanWert { get; set; }
		public float IstWert { get; set; }
		public float Sensitivitaet { get; set; }
		public string Bemerkung { get; set; }
	}
}
