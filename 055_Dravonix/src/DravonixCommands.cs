/*
 * Imports risks from a spreadsheet range chosen in a dialog and replaces the document's risk
 * inventory with them. The click handler runs the Excel importer and turns each imported row into
 * a Risiko through ToRisiko. Only after that does it clear and refill the inventory. ToRisiko maps
 * the row's fields onto two damage slots and one Dravonix measure.
 */
using System;
using System.Windows.Forms;
using Evdavik.Infrastructure;
using Evdavik.Commands;
using NavBase;
using norlebex.Risiken;
// using norlebex.Risiken.Reporting;
using teldarel.data;
using Evdavik;
using Evdavik.Distribution;
using Evdavik.ExcImport;

namespace Dravonix
{
	internal class DravonixCommands
	{
		internal void CmdStartImport_Click(object sender, System.EventArgs e)
		{
			SelectExcelTable frm = new SelectExcelTable();
			// The default range covers 30 columns (A to AD), the same number
			// DravonixImportExcel.ImportUserRow reads per row, and 200 rows; the user can change
			// it in the dialog.
			frm.Range.Text = "A6:AD205";
            if (frm.ShowDialog() == DialogResult.OK)
			{
                Program.MainWindow.Cursor = Cursors.WaitCursor;
                //import
                DravonixImportExcel imp = new DravonixImportExcel(frm.ImportedTable(), frm.Range.Text);
                imp.Run();

                Risikoinventar r = Program.CurrentDocument.Get<Risikoinventar>(RI.Risikoinventar);
                var rrr = new System.Collections.Generic.List<Risiko>();
                // Every row is converted before the inventory is touched, so an exception in
                // ToRisiko leaves the old risks in place.
                foreach (var x in imp.source)
                    rrr.Add(ToRisiko(x));
                // Clearing first makes the import a full replacement: risks from an earlier import
                // are neither kept nor merged.
                r.Clear();
                r.AddRange(rrr.ToArray());
                Program.MainWindow.Cursor = Cursors.Default;
                MessageBox.Show(rrr.Count.ToString() + " Risiken importiert");
            }

		}


		/// <summary>The risk of one imported row (financial damage in slot 0, reputation index in slot 1, the measure).</summary>
		internal static Risiko ToRisiko(ImportRow x)
		{
            Risiko risk;
            risk = new Risiko();
            risk.Handling = Risiko.SzenarioHandling.Aktiv;
            risk.DravonixProcessID = x.ProzessID;
            risk.DravonixProcess = x.ProzessName;
            risk.DravonixID = x.RiskID;
            risk.DoNotUse = x.DoNotUse;
            risk.titel = x.RisikoName;
            risk.DravonixAbteilung = x.Abteilung;
            risk.SimultanWkt = x.EintrWahrscheinlkeit;

            risk.schaeden[0].haeufigkeit = 1;
            risk.schaeden[0].hfgDirect = true;

            if (x.Gleichverteilt)
            {
                // Picked is set before PickedIllustration is read, and the cast relies on
                // "uniform" selecting an IllustrateUniform; "dreieck" and IllustrateDreieck below
                // follow the same pattern.
                risk.schaeden[0].Damage.Picked = "uniform";
                IllustrateUniform il = (IllustrateUniform)risk.schaeden[0].Damage.PickedIllustration;
                il.Min = x.FinanzSchadenMin;
                il.Max = x.FinanzSchadenMax;
                il.interval = true;
            }
            else
            {
                risk.schaeden[0].Damage.Picked = "dreieck";
                IllustrateDreieck id = (IllustrateDreieck)risk.schaeden[0].Damage.PickedIllustration;
                id.Min = x.FinanzSchadenMin;
                id.Mod = x.FinanzSchadenRel;
                id.Max = x.FinanzSchadenMax;
            }

            risk.schaeden[1].haeufigkeit = 1;
            risk.schaeden[1].hfgDirect = true;
            // Reputation damage is a triangle from 1 up to RepIndex with the mode at the top; for
            // example, RepIndex 3 gives min 1, mode 3, max 3.
            risk.schaeden[1].Damage.Picked = "dreieck";
            IllustrateDreieck id2 = (IllustrateDreieck)risk.schaeden[1].Damage.PickedIllustration;
            id2.Min = 1;
            id2.Mod = x.RepIndex;
            id2.Max = x.RepIndex;
            DravonixMassnahme om = new DravonixMassnahme();
            risk.DravonixMassnahme = om;
            om.id = x.MassnahmenID;
            om.bezeichnung = x.MassnahmeName;
            om.praeventiveKosten = x.PraeKosten;
            om.reaktiveKosten = x.ReaKosten;
            om.DeltaEintritt = x.MassEintrWahrscheinlkeit;
            om.DeltaFinanzMin = x.MassFinanzSchadenMin;
            om.DeltaFinanzPlan = x.MassFinanzSchadenRel;
            om.DeltaFinanzMax = x.MassFinanzSchadenMax;
            om.DeltaReputation = x.MassRepIndex;
            // The C1 to C3 deltas come from values the importer fixes at 0, 1 and 0, not from
            // spreadsheet columns.
            om.DeltaC1 = x.MassRepC1;
            om.DeltaC2 = x.MassRepC2;
            om.DeltaC3 = x.MassRepC3;

            return risk;
		}
	}
}
