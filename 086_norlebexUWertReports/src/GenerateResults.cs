/*
 * Builds the saved outcome results stored on a document under VC.UWRESULTS.Name. Run does nothing
 * unless the document already has that member. It stores null when there is no simulation and
 * leaves the member unchanged when TVPeriod is at or past MaxPeriods. Otherwise it sets a new
 * SavedUWResults and adds two OutcomeGroups per alternative, Variationskoeffizient then WACC. Each
 * group is filled by FillGroup from a list of report definitions that share one formula object per
 * mix.
 */
using Evdavik.Documents;
using System.Linq;

namespace norlebex.UWert.Reports {
  public static class SaveUWResults {
    public static object Compute(Evdavik.Documents.IDocument doc) {
      return 7;
    }
  }

  public static class GenerateResults {

    public static bool[] boolvalues = { true, false };

    /// <summary>
    /// Adds the outcome of each OutcomeLine in every definition's lines, in order, skipping lines
    /// whose characteristics id is null or empty.
    /// </summary>
    public static void FillGroup(OutcomeGroup sg, System.Collections.Generic.List<OutcomeReportDefinition> list) {
      foreach (var v in list) {
        foreach (var sl in v.lines.OfType<OutcomeLine>()) {
          if (string.IsNullOrEmpty(sl.characteristics.id))
            continue;
          sg.list.Add(sl.outcome);
        }
      }
    }

    /// <summary>
    /// Returns an empty group and fills the caller's list with the WACC report definitions, all
    /// sharing one FormulasWACC. The caller must then call FillGroup to populate the group.
    /// </summary>
    public static OutcomeGroup CreateWACCList(UWDocument uw, int mix, System.Collections.Generic.List<OutcomeReportDefinition> list) {
      OutcomeGroup sg = new OutcomeGroup();
      sg.context = "WACC";
      sg.alternative = mix;
      FormulasWACC sw = new FormulasWACC(uw, mix);

      list.Add(new OutcomeReport1WACC(uw, sw));
      list.Add(new OutcomeReport1b(uw, sw));
      list.Add(new OutcomeReportMarktparameter(uw, sw));
      list.Add(new OutcomeReportBewertungsparameterWACC(uw, sw));
      list.Add(new OutcomeReportPlanungsstruktur(uw, sw));
      list.Add(new OutcomeReportWACC5(uw, sw));
      list.Add(new OutcomeReportPlausibilitaet(uw, sw));
      return sg;
    }

    public static void Run(IDocumentInformation cd) {
      var doc = cd.Document;
      if (!doc.Member.ContainsKey(VC.UWRESULTS.Name))
        return;
      UWDocument uw = new UWDocument(doc);
      if (uw.Sim != null) {
        if (uw.TVPeriod >= uw.Sim.MaxPeriods)
          return;

        var sur = new SavedUWResults();
        ((IWritableDocument)doc).Set(VC.UWRESULTS.Name, sur);

        // Two groups per alternative: with MaxAlternatives 3, sur ends with 6 groups, alternating
        // Variationskoeffizient and WACC for mixes 0, 1 and 2.
        for (int mix = 0; mix < uw.Sim.MaxAlternatives; mix++) {
          var oi = new OutcomeGroup();
          oi.context = "Variationskoeffizient";
          oi.alternative = mix;
          sur.groups.Add(oi);
          FormulasVariationskoeffizient sv = new FormulasVariationskoeffizient(uw, mix);
          System.Collections.Generic.List<OutcomeReportDefinition> ReportList = new System.Collections.Generic.List<OutcomeReportDefinition>();
          ReportList.Add(new OutcomeReport1(uw, sv));
          ReportList.Add(new OutcomeReport1b(uw, sv));
          ReportList.Add(new OutcomeReportMarktparameter(uw, sv));
          ReportList.Add(new OutcomeReportBewertungsparameter(uw, sv));
          ReportList.Add(new OutcomeReportPlanungsstruktur(uw, sv));
          ReportList.Add(new OutcomeReport4(uw, sv));
          ReportList.Add(new OutcomeReportVK5(uw, sv));
          ReportList.Add(new OutcomeReportPlausibilitaet(uw, sv));
          FillGroup(oi, ReportList);
          // Emptied so the same list can collect the WACC definitions without the earlier ones.
          ReportList.Clear();
          oi = CreateWACCList(uw, mix, ReportList);
          sur.groups.Add(oi);
          FillGroup(oi, ReportList);

        }
      } else {
        ((IWritableDocument)doc).Set(VC.UWRESULTS.Name, (SavedUWResults)null);
      }
    }
  }

}
