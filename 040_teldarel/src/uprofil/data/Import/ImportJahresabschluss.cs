/*
 * Copies numbers from one column of a two-dimensional cell array into named members of a
 * Jahresabschluss. Convert walks a fixed table of row indexes and member names and calls Write for
 * each one. Write reads that row in the column given to the constructor and accepts a boxed
 * double, or a value the double TypeConverter can convert. It hands the number to
 * Jahresabschluesse.WriteMemberIfPossible. Null or unconvertible cells are passed over without any
 * report.
 */
using System;
using System.ComponentModel;

using teldarel.data;
using Evdavik.Properties;

namespace teldarel.uprofil.data.Import
{
	public class ImportJahresabschluss
	{
		/// <summary>
		/// Only references are kept, and the array is read only when Convert runs, so changes made
		/// to it before then are seen.
		/// </summary>
		public ImportJahresabschluss(Jahresabschluss j, Object[,] t, int column)
		{
			this.ja = j;
            this.column = column;
			this.t = t;
		}

		public void Convert()
        {
			// The offset of -1 turns the listed 1-based positions into 0-based rows: umsatz is
			// read from row 0 and ausschuettungsquote from row 109. The array needs at least 110
			// rows, or the last calls throw IndexOutOfRangeException after the earlier members
			// have been written.
			int s = -1;
			Write(1 + s, "umsatz");
			Write(2+s, "umsatzerloese");
			Write(3 + s, "bestandsveraenderungen");
			Write(4 + s, "aktivierteEigenleistungen");
			Write(5 + s, "sonstigeErtraege");
			Write(6 + s, "materialaufwand");
			Write(7 + s, "materialRHB");
			Write(8 + s, "materialLeistungen");
			Write(9 + s, "deckungsbeitrag");
			Write(10 + s, "personalaufwand");
			Write(11 + s, "personalLG");
			Write(12 + s, "personalSozial");
			Write(13 + s, "sonstigerAufwandmitPraemie");
			Write(14 + s, "sonstigeraufwand");
			Write(15 + s, "versicherungspraemie");
			Write(16 + s, "FixKosten");
			Write(17 + s, "EBITDA");
			Write(18 + s, "abschreibungen");
			Write(19 + s, "abschreibungenIM");
			Write(20 + s, "abschreibungenUV");
			Write(21 + s, "EBIT");
			Write(22 + s, "beteiligungsertraege");
			Write(23 + s, "wertpapierertraege");
			Write(24 + s, "zinsertraege");
			Write(25 + s, "abschreibungenFA");
			Write(26 + s, "zinsaufwendungen");
			Write(27 + s, "Finanzergebnis");
			Write(28 + s, "EBT");
			Write(29 + s, "aoertraege");
			Write(30 + s, "aoaufwendungen");
			Write(31 + s, "aoErgebnis");
			Write(32 + s, "ErgebnisVorSteuer");
			Write(33 + s, "EuESteuern");
			Write(34 + s, "Jahresueberschuss");
			// Rows 34 and 35 both target freecashflow, and the call for row 35 runs second.
			Write(35 + s, "freecashflow");
            Write(36 + s, "freecashflow");
			Write(37 + s, "cashflow");
			// Row 37 is skipped here, and row 75 is skipped before eigenkapital, so those cells
			// are never read.
			Write(39 + s, "ausstehendeEinlagen");
			Write(40 + s, "anlagevermoegen");
			Write(41 + s, "immaterielleVM");
			Write(42 + s, "konzessionen");
			Write(43 + s, "firmenwert");
			Write(44 + s, "geleisteteAnzahlungenIM");
			Write(45 + s, "sachanlagen");
			Write(46 + s, "immobileSA");
			Write(47 + s, "mobileSA");
			Write(48 + s, "andereAnlagen");
			Write(49 + s, "geleisteteAnzahlungenSA");
			Write(50 + s, "finanzanlagen");
			Write(51 + s, "AnteileAnUnternehmen");
			Write(52 + s, "AusleihungenAnUnternehmen");
			Write(53 + s, "Beteiligungen");
			Write(54 + s, "AusleihungenAnBeteiligteUnternehmen");
			Write(55 + s, "WertpapiereAV");
			Write(56 + s, "sonstigeAusleihungen");
			Write(57 + s, "umlaufvermoegen");
			Write(58 + s, "vorratsvermoegen");
			Write(59 + s, "VorraeteRHB");
			Write(60 + s, "VorraeteHalbprodukte");
			Write(61 + s, "VorraeteFertigprodukte");
			Write(62 + s, "geleisteteAnzahlungenUV");
			Write(63 + s, "forderungen");
			Write(64 + s, "ForderungenLuL");
			Write(65 + s, "ForderungenUnternehmen");
			Write(66 + s, "ForderungenBeteiligteUnternehmen");
			Write(67 + s, "ForderungenGegenGesellschafter");
			Write(68 + s, "sonstigeVM");
			Write(69 + s, "wertpapiereUV");
			Write(70 + s, "AnteileUnternehmen");
			Write(71 + s, "eigeneAnteile");
			Write(72 + s, "sonstigeWertpapiere");
			Write(73 + s, "liquideMittel");
			Write(74 + s, "aRAP");
			Write(75 + s, "nichtDurchEKgedeckterFehlbetrag");
			Write(77 + s, "eigenkapital");
			Write(78 + s, "gezKapital");
			Write(79 + s, "kapitalruecklage");
			Write(80 + s, "gewinnruecklagen");
			Write(81 + s, "gesetzlicheRuecklagen");
			Write(82 + s, "RuecklageneigeneAnteile");
			Write(83 + s, "satzungsmaessigeRuecklagen");
			Write(84 + s, "andereGewinnruecklagen");
			Write(85 + s, "gewinnvortrag");
			Write(86 + s, "bilanzgewinn");
			Write(87 + s, "sonderpostenruecklagen");
			Write(88 + s, "rueckstellungen");
			Write(89 + s, "pensionsrueckstellungen");
			Write(90 + s, "steuerrueckstellungen");
			Write(91 + s, "andererueckstellungen");
			Write(92 + s, "fremdkapital");
			Write(93 + s, "anleihen");
			Write(94 + s, "VerbindlichkeitenBankenGesamt");
			Write(95 + s, "verbindlichkeitenBanken");
			Write(96 + s, "langfristigeBankverbindlichkeiten");
			Write(97 + s, "erhalteneanzahlungen");
			Write(98 + s, "verbindlichkeitenLuL");
			Write(99 + s, "wechsel");
			Write(100 + s, "verbindlichkeitenUnternehmen");
			Write(101 + s, "verbindlichkeitenbeteiligteUnternehmen");
			Write(102 + s, "sonstigeverbindlichkeiten");
			Write(103 + s, "VerbindlichkeitenGegenGesellschafter");
			Write(104 + s, "pRAP");
			Write(105 + s, "kurzfristigesFremdkapital");
			Write(106 + s, "betriebsnotwendigerAnteilLiquiderMittel");
			Write(107 + s, "nichtBetriebsnotwendigeLiquideMittel");
			Write(108 + s, "betriebsnotwendigesVermoegenCE");
			Write(109 + s, "betriebsnotwendigeLiquiditaet");
			Write(110 + s, "ausschuettungsquote");


		}

		/// <summary>
		/// Applies the same tests as Write but returns the number, or null for a null or
		/// unconvertible cell. The column argument is unused, and the cell always comes from the
		/// constructor's column.
		/// </summary>
		protected double? AsDouble(int row, int column)
        {
			Object o = t[row, this.column];

			if (o is double)
            {
				return (double)o;
            }
			else if (o != null && dConverter.CanConvertFrom(o.GetType()))
            {
				// For a string, ConvertFrom parses with the current culture and throws if the text
				// is not a number. Types such as int are not accepted by the double converter and
				// end as null.
				return (double) dConverter.ConvertFrom(o);
            }
			return null;
		}

		/// <summary>
		/// The bool from WriteMemberIfPossible is discarded, so a member the target cannot take is
		/// passed over silently, like an unreadable cell.
		/// </summary>
		protected void Write(int line, String member)
        {
			Object o = t[line, column];
			if (o is double)
			{
				double d = (double)o;
				teldarel.data.Jahresabschluesse.WriteMemberIfPossible(ja, member, d);
			}
			else if (o != null && dConverter.CanConvertFrom(o.GetType()))
			{
				double d = (double)dConverter.ConvertFrom(o);
				teldarel.data.Jahresabschluesse.WriteMemberIfPossible(ja, member, d);
			}

		}

		/// <summary>
		/// Obtained once and shared by all instances of this class.
		/// </summary>
		private static readonly TypeConverter dConverter = TypeDescriptor.GetConverter(typeof(double));

		protected Jahresabschluss ja;
		protected object[,] t;
		protected int column;

	}
}
