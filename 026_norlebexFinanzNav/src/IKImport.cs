/*
 * Imports annual financial statements from an Excel workbook into the current document. ImportIst
 * reads actual years from the sheets Kurzfassung and Bilanz, ImportPlan reads plan years from
 * VorschauKurz and VorschauLang, and the Cmd handlers fetch the current document and pass the
 * relevant collections in. Both importers scan every second column of a header row and take a
 * column only if its header holds a date serial. They fill a template-created Jahresabschluss from
 * fixed row positions and replace the target collection only after the whole workbook has been
 * read. ImportPlan also rebuilds the asset inventory from a per-year matrix of asset movements and
 * resets the credit inventory to a single credit.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using norlebex.Anlagespiegel;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;

using teldarel.data;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Aggr.Tools;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Services;

namespace norlebex.FinanzNav
{
	public partial class IKImport
	{
		/// <summary>
		/// Returns the Excel column letters for the column offset positions to the right of start.
		/// It converts to a 1-based column number and emits bijective base-26 digits, decrementing
		/// before each modulo so that 26 maps to Z and 27 to AA. Example: start 'G', offset 22
		/// gives n 29; 28 % 26 is 2, giving C, and n becomes 1; then 0 % 26 gives A, so the result
		/// is AC.
		/// </summary>
		private static string Spaltenbuchstaben(char start, int offset)
		{
			int n = start - 'A' + offset + 1;
			string s = "";
			while (n > 0)
			{
				n--;
				s = (char)('A' + n % 26) + s;
				n /= 26;
			}
			return s;
		}

		/// <summary>
		/// Twenty-four item names: eight currency codes each with a 3M and a 5Y entry, then
		/// Konjunktur, then a Kurs entry for each of the seven non-EUR codes.
		/// </summary>
		protected static string[] korritems = new string[] { "EUR3M", "EUR5Y", "USD3M", "USD5Y", "CHF3M", "CHF5Y", "JPY3M", "JPY5Y", "CZK3M",
															   "CZK5Y", "HUF3M", "HUF5Y", "PLN3M", "PLN5Y", "SKK3M", "SKK5Y", "Konjunktur",
															   "USDKurs", "CHFKurs", "JPYKurs", "CZKKurs", "HUFKurs", "PLNKurs", "SKKKurs" };

		/// <summary>
		/// Menu handler that imports actual years into the current document, then dates its empty
		/// plan years. ImportIst handles its own errors and cancellation, so the dating loop runs
		/// afterwards in every case.
		/// </summary>
		public static void CmdImportIst(object sender, EventArgs e)
		{
			RDoc doc = new RDoc(_DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document);


			ImportIst(doc.Jahresabschluesse);

			// plandate advances for every plan entry but only empty ones are overwritten, so each
			// empty entry gets the date matching its position: the third entry gets the last
			// actual Stichtag plus three years.
			DateTime plandate = doc.Jahresabschluesse.letzter().Stichtag;

			foreach (Jahresabschluss ja in doc.planungen.ItemArray)
			{ 
				plandate = plandate.AddYears(1);

				if (ja.IsEmpty())
					ja.Stichtag = plandate;
			}
		}

		/// <summary>
		/// Passes the current document's RisikofaktorenInventar() result to ImportRFKorr;
		/// CmdImportRF below does the same with ImportRFDef.
		/// </summary>
		public static void CmdImportKorr(object sender, EventArgs e)
		{
			ImportRFKorr(_DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document.RisikofaktorenInventar());
		}

		public static void CmdImportPlan(object sender, EventArgs e)
		{
			RDoc doc = new RDoc(_DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document);

			// The last actual year is the opening position for the plan import; KreditDoc and
			// AnlageDoc wrap doc.doc so ImportPlan can reset credits and assets as well.
			ImportPlan(doc.planungen, doc.Jahresabschluesse.letzter(), new KreditDoc(doc.doc), new AnlageDoc(doc.doc));
		}

		public static void CmdImportRF(object sender, EventArgs e)
		{
			ImportRFDef(_DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document.RisikofaktorenInventar());
		}

		/// <summary>
		/// Reads up to twelve actual years and, after the user confirms, replaces list with them in
		/// column order. list stays as it was if the dialog is cancelled, the user answers No, or a
		/// read throws, because it is cleared only after every column is processed. If no column
		/// qualifies, a confirmed import leaves list empty.
		/// </summary>
		public static void ImportIst(Jahresabschluesse list)
		{
			try
			{
				Evdavik.ExcImport.SelectExcelWorkbook openDialog = new Evdavik.ExcImport.SelectExcelWorkbook();

				if (openDialog.ShowDialog() == DialogResult.OK)
				{
					// E5:AB5 spans 24 columns. Index 0 of each dimension is the first cell, so
					// values[0, i] is the header of the column i places right of E.
					object[,] values = openDialog.ImportedTable("Kurzfassung", "E5:AB5");

					if (System.Windows.Forms.MessageBox.Show(_CentralServices.Translator(Central.Instance)["VC.LöschenAllerISTJahresabschluesse"], NavBase.Program.AppName,
															 MessageBoxButtons.YesNo) == DialogResult.Yes)
					{
						List<Jahresabschluss> importiert = new List<Jahresabschluss>();

						// Only every second column is a year: i = 0, 2, …, 22 covers twelve
						// columns.
						for (int i = 0; i <= 22; i += 2)
						{
							Jahresabschluss jabs = (Jahresabschluss)_GlobalTemplates.GlobalTemplates(Central.Instance).isttemplate.CreateProvider(true);

							// A column is imported only when its header is a double above 30000.
							// Text, empty and smaller numeric headers skip the column, and the
							// provider created above is dropped.
							if (values[0, i] != null && values[0, i] is double && (double)values[0, i] > 30000.0)
							{
								// Builds a single-column range such as "E1:E80". The letters are
								// computed from the column index, so columns past Z are named
								// correctly.
								object[,] raw = openDialog.ImportedTable("Kurzfassung", Spaltenbuchstaben('E', i) + "1:" + Spaltenbuchstaben('E', i) + "80");
								object[,] big = openDialog.ImportedTable("Bilanz", Spaltenbuchstaben('E', i) + "1:" + Spaltenbuchstaben('E', i) + "500");

								int d = 0;

								// Converts the Excel 1900 date serial. It subtracts 1 because
								// serial 1 is the first day, and another 1 for the leap day Excel
								// counts in 1900, which is right for every serial the check above
								// admits. Convert.ToInt32 rounds a fractional serial to the
								// nearest whole day.
								jabs.Stichtag = (new DateTime(1900, 1, 1)).AddDays(Convert.ToInt32(values[0, i]) - 2);

								jabs["umsatzerloese"] = Convert.ToDouble(raw[8, d]);
								jabs["bestandsveraenderungen"] = Convert.ToDouble(raw[9, d]);
								jabs["aktivierteEigenleistungen"] = Convert.ToDouble(raw[10, d]);
								jabs["materialRHB"] = Convert.ToDouble(raw[12, d]) + Convert.ToDouble(raw[14, d]);
								jabs["materialLeistungen"] = Convert.ToDouble(raw[13, d]);
								jabs["sonstigeErtraege"] = Convert.ToDouble(raw[16, d]);

								jabs["personalLG"] = Convert.ToDouble(big[52, d]);
								// Row 58 less row 53, so personalLG plus personalSozial equals row
								// 58.
								jabs["personalSozial"] = Convert.ToDouble(big[57, d]) - Convert.ToDouble(big[52, d]);

								jabs["sonstigeraufwandLeasing"] = Convert.ToDouble(raw[18, d]);
								jabs["sonstigeraufwandNormal"] = Convert.ToDouble(raw[19, d]);

								jabs["abschreibungenUV"] = Convert.ToDouble(raw[21, d]);

								jabs["zinsaufwendungenNonDispo"] = Convert.ToDouble(raw[23, d]);

								jabs["zinsertraegeManuell"] = Convert.ToDouble(raw[24, d]);

								jabs["abschreibungenFA"] = Convert.ToDouble(raw[25, d]);

								jabs["wertpapierertraege"] = Convert.ToDouble(raw[26, d]);

								// Row 120 goes to aoertraegeAnlage and the rest of row 123 to
								// aoertraege, so the two add up to row 123.
								jabs["aoertraege"] = Convert.ToDouble(big[122, d]) - Convert.ToDouble(big[119, d]);
								jabs["aoertraegeAnlage"] = Convert.ToDouble(big[119, d]);

								jabs["aoaufwendungen"] = Convert.ToDouble(big[131, d]);

								jabs["EuESteuern"] = Convert.ToDouble(raw[30, d]);

								jabs["Gewinnvortrag"] = Convert.ToDouble(raw[32, d]);

								jabs["dotKapital"] = Convert.ToDouble(big[144, d]);

								jabs["gewinnvortrag_vorjahr"] = Convert.ToDouble(raw[34, d]);

								jabs["konzessionen"] = Convert.ToDouble(big[176, d]);
								jabs["immobileSA"] = Convert.ToDouble(big[197, d]);
								jabs["technischeAnlagen"] = Convert.ToDouble(big[207, d]);
								jabs["geleisteteAnzahlungenSA"] = Convert.ToDouble(big[208, d]);

								jabs["firmenwert"] = Convert.ToDouble(big[185, d]);

								jabs["geleisteteAnzahlungenIM"] = Convert.ToDouble(big[186, d]);

								double ausgangGAIM = 0.0;
								double ausgangGASA = 0.0;

								// The imported list holds only this run's years, so this is the
								// year imported just before. For the first column it is empty and the
								// opening advance payments stay 0.
								if (importiert.Count > 0)
								{
									Jahresabschluss letzter = importiert[importiert.Count - 1];

									ausgangGAIM = letzter["GeleisteteAnzahlungenIM"];
									ausgangGASA = letzter["geleisteteAnzahlungenSA"];
								}


								// neuwert sums the balances of konzessionen, firmenwert,
								// immobileSA and technischeAnlagen (rows 177, 186, 198, 208) and
								// is the weight base for the split below.
								double neuwert = Convert.ToDouble(big[176, d]) + Convert.ToDouble(big[185, d]) + Convert.ToDouble(big[197, d]) + Convert.ToDouble(big[207, d]);
								double gaanzag = 0.0;

								// gaanzag is the year's change in both advance-payment balances.
								// The test is on the column index, not on whether an earlier year
								// was imported, so if column 0 is skipped the next imported year
								// is measured against opening values of 0.
								if (i > 0)
								{
									gaanzag += Convert.ToDouble(big[186, d]) - ausgangGAIM;
									gaanzag += Convert.ToDouble(big[208, d]) - ausgangGASA;
								}

								double abschreib = Convert.ToDouble(big[170, d]) + Convert.ToDouble(big[191, d]) + Convert.ToDouble(big[201, d]) + Convert.ToDouble(big[179, d]) + gaanzag;


								// When the four asset rows plus gaanzag differ from row 249, row
								// 249 less gaanzag is split over the four assets in proportion to
								// their balances. Example: check 100 with balances 20, 30, 50 and
								// 0 gives 20, 30, 50 and 0. If neuwert is 0 the double division
								// yields NaN or infinity instead of throwing.
								if (abschreib != Convert.ToDouble(big[248, d]))
								{
									double check = Convert.ToDouble(big[248, d]) - gaanzag;
									

									jabs["konzessionenZugang"] = check * Convert.ToDouble(big[176, d]) / neuwert;
									jabs["immobileSAZugang"] = check * Convert.ToDouble(big[197, d]) / neuwert;
									jabs["technischeAnlagenZugang"] = check * Convert.ToDouble(big[207, d]) / neuwert;
									jabs["firmenwertZugang"] = check * Convert.ToDouble(big[185, d]) / neuwert;
								}
								else
								{
									// The totals agree, so each asset's own row is taken.
									jabs["konzessionenZugang"] = Convert.ToDouble(big[170, d]);
									jabs["immobileSAZugang"] = Convert.ToDouble(big[191, d]);
									jabs["technischeAnlagenZugang"] = Convert.ToDouble(big[201, d]);

									jabs["firmenwertZugang"] = Convert.ToDouble(big[179, d]);
								}

								if (i > 0)
								{
									// The change in geleisteteAnzahlungenSA is split into its
									// positive and negative part. Opening 50 and closing 80 give
									// Zugang 30 and Abgang 0; closing 20 gives Zugang 0 and Abgang
									// 30. For column 0 neither key is assigned.
									jabs["geleisteteAnzahlungenSAZugang"] = Math.Max(Convert.ToDouble(big[208, d]) - ausgangGASA, 0.0);
									jabs["geleisteteAnzahlungenSAAbgang"] = Math.Max(-(Convert.ToDouble(big[208, d]) - ausgangGASA), 0.0);
								}


								jabs["BeteiligungenUndAnteile"] = Convert.ToDouble(big[219, d]);
								jabs["AusleihungenSonstiges"] = Convert.ToDouble(big[228, d]);

								jabs["geleistAnzahlungenFinanzanl"] = Convert.ToDouble(big[239, d]);

								jabs["WertpapiereAV"] = Convert.ToDouble(big[238, d]);

								//assets
								jabs["VorraeteRHB"] = Convert.ToDouble(big[255, d]);  //RH
								jabs["VorraeteHalbprodukte"] = Convert.ToDouble(big[256, d]);  //Res
								jabs["VorraeteHandelswaren"] = Convert.ToDouble(big[257, d]);  //HW
								jabs["VorraeteNichtAbrechenbareLeistungen"] = Convert.ToDouble(big[258, d]);  //PC

								jabs["geleisteteAnzahlungenUV"] = Convert.ToDouble(big[259, d]);

								jabs["ForderungenLuL"] = Convert.ToDouble(raw[60, d]);
								jabs["ForderungenKonzern"] = Convert.ToDouble(raw[61, d]);
								jabs["ForderungenSonstige"] = Convert.ToDouble(raw[62, d]);

								jabs["wertpapiereUV"] = Convert.ToDouble(big[281, d]);
								jabs["liquideMittelKassa"] = Convert.ToDouble(big[282, d]);
								jabs["LiMiSonst"] = Convert.ToDouble(big[283, d]);


								//liablities
								jabs["gezKapital"] = Convert.ToDouble(big[301, d]);
								jabs["nachrangigesKapital"] = Convert.ToDouble(big[302, d]);
								jabs["kapitalruecklage"] = Convert.ToDouble(big[304, d]);
								jabs["gewinnruecklagen"] = Convert.ToDouble(big[306, d]);
								// Combines rows 312, 302, 303, 305, 307 and 315 with the signs
								// shown; row 315 is also stored negated as ausschuettungenManuell.
								jabs["RestEigenkapital"] = Convert.ToDouble(big[311, d]) - Convert.ToDouble(big[301, d]) + Convert.ToDouble(big[302, d]) - Convert.ToDouble(big[304, d]) - Convert.ToDouble(big[306, d]) + Convert.ToDouble(big[314, d]);

								jabs["maxEinlagen"] = Convert.ToDouble(big[316, d]);
								jabs["ausschuettungenManuell"] = -Convert.ToDouble(big[314, d]);

								jabs["sonstpassiva"] = Convert.ToDouble(raw[69, d]);

								jabs["Sozialkapital"] = Convert.ToDouble(raw[71, d]);

								jabs["langfristigeKonzernverbindlichkeiten"] = Convert.ToDouble(raw[73, d]);
								jabs["langfristigeBankverbindlichkeiten"] = Convert.ToDouble(big[364, d]);
								jabs["sonstigeLangfristigeRckstl"] = Convert.ToDouble(big[341, d]) + Convert.ToDouble(big[342, d]);
								jabs["sonstigeLangfristigeVerbindlichkeiten"] = Convert.ToDouble(big[377, d]);

								jabs["stilleeinlsonslfrVerb"] = Convert.ToDouble(big[370, d]);

								jabs["verbindlichkeitenLuL"] = Convert.ToDouble(raw[77, d]);
								jabs["kurzfristigeKonzernverbindlichkeiten"] = Convert.ToDouble(raw[78, d]);
								jabs["VorgGewinnausch"] = Convert.ToDouble(big[410, d]);
								// Row 411 is held separately as VorgGewinnausch and taken out of
								// row 80, so the two keys together still add up to row 80.
								jabs["sonstigeKurzfristigeVerbindlichkeiten"] = Convert.ToDouble(raw[79, d]) - Convert.ToDouble(big[410, d]);

								//unsortiert
								jabs["Beschaeftigte"] = Convert.ToDouble(big[164, d]);

								importiert.Add(jabs);
							}
						}

						list.Clear(true);
						foreach (Jahresabschluss ja in importiert)
							list.Add(ja);
					}

				}
			}
			catch (Evdavik.ExcImport.SelectExcelWorkbook.ExcelNotFoundException)
			{
				// Raised when Excel cannot be found; the user gets a translated message and
				// nothing is imported.
				MessageBox.Show(_CentralServices.Translator(Central.Instance)["VC.MSExcelNichtGefunden"], Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			catch (Exception ex)
			{
				// Any other failure, such as a cell that cannot be converted, goes to the central
				// error handler.
				_CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
			}
		}

		/// <summary>
		/// Reads up to twelve plan years following letztesist, replaces list with them, and
		/// rebuilds the credit and asset inventories of kdoc and adoc. letztesist is never added to
		/// list; it is the opening position for the first plan year and the source of the opening
		/// asset balances. Nothing is written if no column qualifies, the dialog is cancelled or
		/// the user rejects a date gap.
		/// </summary>
		public static void ImportPlan(Jahresabschluesse list, Jahresabschluss letztesist, KreditDoc kdoc, AnlageDoc adoc)
		{
			try
			{
				Evdavik.ExcImport.SelectExcelWorkbook openDialog = new Evdavik.ExcImport.SelectExcelWorkbook();
				GlobalTemplates gt = _GlobalTemplates.GlobalTemplates(Central.Instance);
				ProviderTemplate pt0 = gt.isttemplate;
				// pt0 supplies only asset labels below; the plan years themselves come from pt1.
				ProviderTemplate pt1 = gt.plantemplate;

				if (openDialog.ShowDialog() == DialogResult.OK)
				{
					// Same layout as in ImportIst, but starting at column G: G5:AD5 is 24 columns.
					object[,] values = openDialog.ImportedTable("VorschauKurz", "G5:AD5");

					List<Jahresabschluss> planabschluesse = new List<Jahresabschluss>();
					// Entry 0 is the last actual year, so planabschluesse[Count - 1] is always the
					// year before the one being read, and plan years start at index 1.
					planabschluesse.Add(letztesist);

					List<double> steuern = new List<double>();
					List<double> zinsertraege = new List<double>();
					List<double> aufzinsungen = new List<double>();

					int anzAnlagen = 4;

					string[] anlbezs = new string[] { "konzessionen", "immobileSA", "technischeAnlagen", "geleisteteAnzahlungenSA" };

					// Rows: 0 holds the opening balances, and row k holds column pair k. Columns
					// come in blocks of four per asset in the order of anlbezs: 0–3 balances, 4–7
					// additions, 8–11 disposals, 12–15 depreciation, 16–19 write-ups.
					double[,] umbuchungsmatrix = new double[13, 20];
					// Records which matrix row each imported year used, because skipped columns
					// leave gaps in the row numbers.
					List<int> matrixzeilen = new List<int>();

					// The opening balances of the four assets come from the last actual year.
					for (int a = 0; a < anzAnlagen; a++)
						umbuchungsmatrix[0, a] = letztesist[anlbezs[a]];

					for (int i = 0; i <= 22; i += 2)
					{
						Jahresabschluss jabs = (Jahresabschluss)pt1.CreateProvider(true);

						if (values[0, i] != null && values[0, i] is double && (double)values[0, i] > 30000.0)
						{
							// Unlike ImportIst, the fractional part is kept, so a serial with a
							// time of day gives a Stichtag off midnight, which then fails the
							// exact comparison below.
							jabs.Stichtag = (new DateTime(1900, 1, 1)).AddDays(Convert.ToDouble(values[0, i]) - 2.0);

							// Checked only for the first qualifying column: it must fall exactly
							// one year after letztesist.Stichtag. Otherwise the user is asked, and
							// No abandons the whole import before anything has been changed.
							if (planabschluesse.Count == 1)
							{
								if (!(letztesist.Stichtag.AddYears(1).Equals(jabs.Stichtag)))
									if (MessageBox.Show(_CentralServices.Translator(Central.Instance)["VC.ErstesPlanJahrfolgtnichtaufLetztesIstJahr"], Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
										return;

							}

							object[,] raw = openDialog.ImportedTable("VorschauKurz", Spaltenbuchstaben('G', i) + "1:" + Spaltenbuchstaben('G', i) + "80"); //VorschauKurz
							object[,] big = openDialog.ImportedTable("VorschauLang", Spaltenbuchstaben('G', i) + "1:" + Spaltenbuchstaben('G', i) + "500"); //VorschauLang

							int d = 0;

							jabs["umsatzerloese"] = Convert.ToDouble(raw[8, d]);
							jabs["bestandsveraenderungen"] = Convert.ToDouble(raw[9, d]);
							jabs["aktivierteEigenleistungen"] = Convert.ToDouble(raw[10, d]);
							jabs["materialRHB"] = Convert.ToDouble(raw[12, d]) + Convert.ToDouble(raw[14, d]);
							jabs["materialLeistungen"] = Convert.ToDouble(raw[13, d]);
							jabs["sonstigeErtraege"] = Convert.ToDouble(raw[16, d]);

							jabs["personalLG"] = Convert.ToDouble(big[52, d]);
							jabs["personalSozial"] = Convert.ToDouble(big[57, d]) - Convert.ToDouble(big[52, d]);

							jabs["sonstigeraufwandLeasing"] = Convert.ToDouble(raw[18, d]);
							jabs["sonstigeraufwandNormal"] = Convert.ToDouble(raw[19, d]);

							steuern.Add(Convert.ToDouble(raw[21, d]));

							jabs["zinsertraegeManuell"] = Convert.ToDouble(raw[24, d]);

							jabs["abschreibungenFA"] = Convert.ToDouble(raw[25, d]);

							jabs["wertpapierertraege"] = Convert.ToDouble(raw[26, d]);

							jabs["aoertraege"] = Convert.ToDouble(big[122, d]) - Convert.ToDouble(big[119, d]);
							jabs["aoertraegeAnlage"] = Convert.ToDouble(big[119, d]);

							jabs["aoaufwendungen"] = Convert.ToDouble(big[131, d]);

							jabs["dotKapital"] = Convert.ToDouble(big[144, d]);

							aufzinsungen.Add(Convert.ToDouble(raw[30, d]));
							double vorSteuer = Convert.ToDouble(raw[28, d]);
							// Row 31 divided by row 29, floored at 0, and 0 when row 29 is 0.
							// Example: 50 over 200 gives 0.25; a negative ratio gives 0.
							jabs["steuersatz"] = vorSteuer == 0.0 ? 0.0 : Math.Max(0.0, Convert.ToDouble(raw[30, d]) / vorSteuer);



							// Matrix row i / 2 + 1 belongs to this column pair. The balances go in
							// columns 0–3, depreciation in 12–14 and write-ups in 16–18.
							// geleisteteAnzahlungenSA gets neither, so its columns 15 and 19 keep
							// the array default of 0.
							umbuchungsmatrix[i / 2 + 1, 0] = Convert.ToDouble(big[176, d]);
							umbuchungsmatrix[i / 2 + 1, 12] = Convert.ToDouble(big[172, d]);
							umbuchungsmatrix[i / 2 + 1, 16] = Convert.ToDouble(big[173, d]);

							umbuchungsmatrix[i / 2 + 1, 1] = Convert.ToDouble(big[197, d]);
							umbuchungsmatrix[i / 2 + 1, 13] = Convert.ToDouble(big[193, d]);
							umbuchungsmatrix[i / 2 + 1, 17] = Convert.ToDouble(big[194, d]);

							umbuchungsmatrix[i / 2 + 1, 2] = Convert.ToDouble(big[207, d]);
							umbuchungsmatrix[i / 2 + 1, 14] = Convert.ToDouble(big[203, d]);
							umbuchungsmatrix[i / 2 + 1, 18] = Convert.ToDouble(big[204, d]);

							umbuchungsmatrix[i / 2 + 1, 3] = Convert.ToDouble(big[208, d]);



							jabs["geleisteteAnzahlungenIM"] = Convert.ToDouble(big[186, d]);

							jabs["firmenwert"] = Convert.ToDouble(big[185, d]);

							// letztesist for the first imported year; afterwards the plan year
							// imported just before.
							Jahresabschluss ausgang = planabschluesse[planabschluesse.Count - 1];

							// Here neuwert is the change in the two advance-payment balances
							// against ausgang, and zufuAnl is the balance sum used as the split
							// weight, the reverse of the names in ImportIst.
							double neuwert = Convert.ToDouble(big[186, d]) - ausgang["GeleisteteAnzahlungenIM"];
							neuwert += Convert.ToDouble(big[208, d]) - ausgang["geleisteteAnzahlungenSA"];

							double zufuAnl = Convert.ToDouble(big[176, d]) + Convert.ToDouble(big[185, d]) + Convert.ToDouble(big[197, d]) + Convert.ToDouble(big[207, d]);
							double gaanzag = Convert.ToDouble(big[170, d]) + Convert.ToDouble(big[191, d]) + Convert.ToDouble(big[201, d]) + Convert.ToDouble(big[179, d]) + neuwert;
							double abganAnl = Convert.ToDouble(big[171, d]) + Convert.ToDouble(big[192, d]) + Convert.ToDouble(big[202, d]) + Convert.ToDouble(big[180, d]);


							// Same test and proportional split as in ImportIst, with row 249 less
							// the advance-payment change divided by zufuAnl. Only the branch where
							// the totals agree fills column 7 with the positive part of the
							// geleisteteAnzahlungenSA change; the other branch leaves it 0.
							if (gaanzag != Convert.ToDouble(big[248, d]))
							{
								double check = Convert.ToDouble(big[248, d]) - neuwert;

								umbuchungsmatrix[i / 2 + 1, 4] = check * Convert.ToDouble(big[176, d]) / zufuAnl;
								umbuchungsmatrix[i / 2 + 1, 5] = check * Convert.ToDouble(big[197, d]) / zufuAnl;
								umbuchungsmatrix[i / 2 + 1, 6] = check * Convert.ToDouble(big[207, d]) / zufuAnl;

								jabs["firmenwertZugang"] = check * Convert.ToDouble(big[185, d]) / zufuAnl;
							}
							else
							{
								umbuchungsmatrix[i / 2 + 1, 4] = Convert.ToDouble(big[170, d]);
								umbuchungsmatrix[i / 2 + 1, 5] = Convert.ToDouble(big[191, d]);
								umbuchungsmatrix[i / 2 + 1, 6] = Convert.ToDouble(big[201, d]);

								umbuchungsmatrix[i / 2 + 1, 7] = Math.Max(Convert.ToDouble(big[208, d]) - ausgang["geleisteteAnzahlungenSA"], 0.0);

								jabs["firmenwertZugang"] = Convert.ToDouble(big[179, d]);
							}

							// Disposals follow the same pattern. If the four asset rows don't add
							// up to row 251, row 251 is split by balance share; otherwise each
							// asset's row is taken, and column 11 gets the negative part of the
							// geleisteteAnzahlungenSA change (opening 80, closing 20 gives 60).
							if (abganAnl != Convert.ToDouble(big[250, d]))
							{
								umbuchungsmatrix[i / 2 + 1, 8] = Convert.ToDouble(big[250, d]) * Convert.ToDouble(big[176, d]) / zufuAnl;
								umbuchungsmatrix[i / 2 + 1, 9] = Convert.ToDouble(big[250, d]) * Convert.ToDouble(big[197, d]) / zufuAnl;
								umbuchungsmatrix[i / 2 + 1, 10] = Convert.ToDouble(big[250, d]) * Convert.ToDouble(big[207, d]) / zufuAnl;

								jabs["firmenwertAbgang"] = Convert.ToDouble(big[250, d]) * Convert.ToDouble(big[185, d]) / zufuAnl;
							}
							else
							{
								umbuchungsmatrix[i / 2 + 1, 8] = Convert.ToDouble(big[171, d]);
								umbuchungsmatrix[i / 2 + 1, 9] = Convert.ToDouble(big[192, d]);
								umbuchungsmatrix[i / 2 + 1, 10] = Convert.ToDouble(big[202, d]);

								umbuchungsmatrix[i / 2 + 1, 11] = Math.Max(ausgang["geleisteteAnzahlungenSA"] - Convert.ToDouble(big[208, d]), 0.0);

								jabs["firmenwertAbgang"] = Convert.ToDouble(big[180, d]);
							}

							jabs["BeteiligungenUndAnteile"] = Convert.ToDouble(big[219, d]);
							jabs["AusleihungenSonstiges"] = Convert.ToDouble(big[228, d]);

							jabs["geleistAnzahlungenFinanzanl"] = Convert.ToDouble(big[239, d]);

							jabs["WertpapiereAV"] = Convert.ToDouble(big[238, d]);

							//Assets
							jabs["VorraeteRHB"] = Convert.ToDouble(big[255, d]);  //RH
							jabs["VorraeteHalbprodukte"] = Convert.ToDouble(big[256, d]);  //Res
							jabs["VorraeteHandelswaren"] = Convert.ToDouble(big[257, d]);  //HW
							jabs["VorraeteNichtAbrechenbareLeistungen"] = Convert.ToDouble(big[258, d]);  //PC

							jabs["geleisteteAnzahlungenUV"] = Convert.ToDouble(big[259, d]);

							jabs["ForderungenLuL"] = Convert.ToDouble(raw[60, d]);
							jabs["ForderungenKonzern"] = Convert.ToDouble(raw[61, d]);
							jabs["ForderungenSonstige"] = Convert.ToDouble(raw[62, d]);

							jabs["wertpapiereUV"] = Convert.ToDouble(big[281, d]);
							jabs["liquideMittelKassa"] = Convert.ToDouble(big[282, d]);
							jabs["LiMiSonst"] = Convert.ToDouble(big[283, d]);

							//liablities
							jabs["gezKapital"] = Convert.ToDouble(big[301, d]);
							jabs["nachrangigesKapital"] = Convert.ToDouble(big[302, d]);
							jabs["kapitalruecklage"] = Convert.ToDouble(big[304, d]);
							jabs["gewinnruecklagen"] = Convert.ToDouble(big[306, d]);
							jabs["RestEigenkapital"] = Convert.ToDouble(big[311, d]) - Convert.ToDouble(big[301, d]) + Convert.ToDouble(big[302, d]) - Convert.ToDouble(big[304, d]) - Convert.ToDouble(big[306, d]) + Convert.ToDouble(big[314, d]);

							jabs["maxEinlagen"] = Convert.ToDouble(big[316, d]);
							jabs["ausschuettungenManuell"] = -Convert.ToDouble(big[314, d]);

							jabs["sonstpassiva"] = Convert.ToDouble(raw[69, d]);

							jabs["Sozialkapital"] = Convert.ToDouble(raw[71, d]);

							zinsertraege.Add(Convert.ToDouble(raw[72, d]));
							jabs["langfristigeKonzernverbindlichkeiten"] = Convert.ToDouble(raw[73, d]);

							jabs["sonstigeLangfristigeVerbindlichkeiten"] = Convert.ToDouble(raw[74, d]);

							jabs["stilleeinlsonslfrVerb"] = Convert.ToDouble(big[370, d]);

							jabs["verbindlichkeitenLuL"] = Convert.ToDouble(raw[77, d]);
							jabs["kurzfristigeKonzernverbindlichkeiten"] = Convert.ToDouble(raw[78, d]);
							jabs["VorgGewinnausch"] = Convert.ToDouble(big[410, d]);  
							jabs["sonstigeKurzfristigeVerbindlichkeiten"] = Convert.ToDouble(raw[79, d]) - Convert.ToDouble(big[410, d]);

							//unsortiert
							jabs["Beschaeftigte"] = Convert.ToDouble(big[164, d]);

							// Added together, so matrixzeilen[a - 1] is the matrix row for
							// planabschluesse[a].
							matrixzeilen.Add(i / 2 + 1);
							planabschluesse.Add(jabs);
						}
					}

					// True once at least one plan year was read, since entry 0 is letztesist.
					if (planabschluesse.Count > 1)
					{
						list.Clear(true);

						Anlage[] anlagen = new Anlage[anzAnlagen];
						// All existing credits are removed and replaced by one credit from
						// KSSetup.CreateDispo with a nominal of 1,000,000,000.
						kdoc.kreditinventar.ClearKredite();
						BaseKredit ko = KSSetup.CreateDispo();
						// The credit starts at the earlier of the last actual year's enddate and
						// the first plan year's startdate; DateTime.Compare below 0 means enddate
						// is earlier.
						if (DateTime.Compare(letztesist.enddate, planabschluesse[1].startdate) < 0)
							ko.anfang = letztesist.enddate;
						else
							ko.anfang = planabschluesse[1].startdate;

						ko.nominal = 1000000000.0;

						kdoc.kreditinventar.AddKredit(ko);

						List<PerPeriod> lp = new List<PerPeriod>();

						for (int i = 0; i < anzAnlagen; i++)
						{
							// lp is reused for each asset. ToArray gives each Anlage its own
							// array, so clearing lp for the next asset leaves the previous one
							// intact.
							lp.Clear();
							anlagen[i] = new Anlage();
							anlagen[i].Abschreibung = Anlage.Abschreibungstyp.Plan;
							anlagen[i].Generic = true;
							anlagen[i].bilanzposition = anlbezs[i];
							anlagen[i].bezeichnung = TemplateAttributes.Label(pt0.SourceTemplate.GetTemplate(anlbezs[i]));
							anlagen[i].anfang = planabschluesse[1].startdate;
							// Acquisition cost and book value both open at the last actual
							// balance, the same value as matrix row 0.
							anlagen[i].AHKAnfang = planabschluesse[0][anlbezs[i]];
							anlagen[i].BWAnfang = planabschluesse[0][anlbezs[i]];


							for (int a = 1; a < planabschluesse.Count; a++)
							{
								// Plan year a reads the matrix row recorded for it. Offsets 4, 8, 12 and 16
								// pick this asset's addition, disposal, depreciation and write-up.
								int z = matrixzeilen[a - 1];
								lp.Add(new PerPeriod() { begin = planabschluesse[a].startdate, investition = umbuchungsmatrix[z, 4 + i], abgaenge = umbuchungsmatrix[z, 8 + i], abschreibung = umbuchungsmatrix[z, 12 + i], zuschreibung = umbuchungsmatrix[z, 16 + i] });
							}

							anlagen[i].PerPeriod = lp.ToArray();
						}

						// The asset inventory is replaced by exactly these four assets.
						adoc.anlageinventar.Anlagen = anlagen;


						// Index 0 is letztesist, so only the imported plan years are added, in
						// column order.
						for (int a = 1; a < planabschluesse.Count; a++)
							list.Add(planabschluesse[a]);
					}
				}
			}
			catch (Evdavik.ExcImport.SelectExcelWorkbook.ExcelNotFoundException)
			{
				MessageBox.Show(_CentralServices.Translator(Central.Instance)["VC.MSExcelNichtGefunden"], Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			catch (Exception ex)
			{
				_CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
			}
		}
	}
}
