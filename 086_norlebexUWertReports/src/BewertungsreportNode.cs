/*
 * Report nodes that hold a mix index and build a Report around a BewertungsReport variant for it.
 * The base class wraps the plain BewertungsReport, and each NodeAttribute-tagged subclass
 * overrides GetReport to pick a specialised report. Mix is exposed both as a node switch and
 * through IAlternativeChild.Alternative, which reads and writes the same m_mix. Initialize hooks
 * document saving so that GenerateResults.Run computes results for the current document before
 * each save.
 */
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using System;
using System.ComponentModel;

using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.UWert.Reports {

  public abstract class BewertungsreportNode : PrintableRenderedNode, Evdavik.Aggr.IAlternativeChild {
    protected int m_mix = 0;

    /// <summary>
    /// Each call adds one more PrepareSave handler, so calling it twice would run GenerateResults
    /// twice per save.
    /// </summary>
    public static void Initialize() {
      // the program's document handler raises PrepareSave(sender, e); the document is the current one
      Central.Instance.Get(NavBase.Program.DocumentHandlerKey).PrepareSave += (s, e) => DocumentHandler_PrepareSave(null, e, Central.Instance.Get(Evdavik.Documents.Only.CurrentDocumentInformation) as CurrentDocument);
    }

    /// <summary>
    /// Any exception from GenerateResults is passed to the error handler instead of propagating
    /// into the save handler. The sender is always null, as passed by the lambda, and e is not
    /// used.
    /// </summary>
    private static void DocumentHandler_PrepareSave(DocumentHandler sender, CancelEventArgs e, CurrentDocument doc) {
      try {
        GenerateResults.Run(doc);
      } catch (Exception exception) {
        Central.Instance.ErrorHandler().ReportError(exception);
      }
    }

    public BewertungsreportNode() {
    }

    /// <summary>
    /// Base nodes report with the plain BewertungsReport; subclasses replace this choice.
    /// </summary>
    public override Report GetReport(ParagraphCreationArguments args) {
      return new Report(new BewertungsReport(args.Document, m_mix));
    }

    /// <summary>
    /// Empty on purpose of this node: data is pushed in by the report's own SetData.
    /// </summary>
    public override void SetData(Paragraph ri) {
    }

    /// <summary>
    /// Renders the form before the base class's ToForm runs.
    /// </summary>
    public override void ToForm() {
      Form.render();
      base.ToForm();
    }

    [NodeSwitch("Mix")]
    public int Mix {
      get {
        return m_mix;
      }
      set {
        m_mix = value;
      }
    }

    /// <summary>
    /// Routes through Mix, so both paths update the same m_mix.
    /// </summary>
    int IAlternativeChild.Alternative {
      get {
        return Mix;
      }
      set {
        Mix = value;
      }
    }
  }

  [NodeAttribute("Bewertungsreport", "Bewertungsreport Variationskoeffizient")]
  public class BewertungsreportNodeVariationskoeffizient : BewertungsreportNode {
    public override Report GetReport(ParagraphCreationArguments args) {
      return new Report(new BewertungsReportVariationskoeffizient(args.Document, m_mix));
    }
  }

  [NodeAttribute("BewertungsreportWACC", "Bewertungsreport WACC")]
  public class BewertungsreportNodeWACC : BewertungsreportNode {
    public override Report GetReport(ParagraphCreationArguments args) {
      return new Report(new BewertungsReportWACC(args.Document, m_mix));
    }
  }

  [NodeAttribute("BewertungsreportSAQ", "Bewertungsreport SAQ")]
  public class BewertungsreportNodeSAQ : BewertungsreportNode {
    public override Report GetReport(ParagraphCreationArguments args) {
      return new Report(new BewertungsReportSAQ(args.Document, m_mix));
    }
  }

  [NodeAttribute("BewertungsreportRisikoprofil", "Bewertungsreport Risikoprofil")]
  public class BewertungsreportNodeRisikoprofil : BewertungsreportNode {
    public override Report GetReport(ParagraphCreationArguments args) {
      return new Report(new BewertungsReportRisikoprofil(args.Document, m_mix));
    }
  }
}
