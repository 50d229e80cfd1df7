/*
 * Describes one outcome through its id, label, symbol, description, symbol document, number
 * format, flags and per-outcome text functions. The OD extension methods look up the symbol or
 * label for an outcome id in OutcomeDefinitions.Instance.
 */
using Evdavik.FlowLayoutDoc;
using Evdavik.Formatting;
using System;

namespace norlebex.UWert.Reports {
  public class OutcomeCharacteristics {
    public string id { get; set; }
    public string label { get; set; }
    public string symbol { get; set; }
    public string description { get; set; }

    public FlowLayoutDocument symboldocument { get; set; }
    public numberstyle formatname { get; set; }

    public string formatstring {
      get; set;
    }

    public OutcomeFlags flags { get; set; }
    public Func<SequelOutcome, string> flabel { get; set; }
    public Func<SequelOutcome, string> fsymbol { get; set; }
    public Func<SequelOutcome, string> fvalue { get; set; }
    public Func<SequelOutcome, string> fdesc { get; set; }

  }

  public static class OD {
    /// <summary>
    /// Extension on the id string, so id.OutcomeSymbol() works. An id not found among the
    /// definitions throws InvalidOperationException naming that id, rather than a
    /// KeyNotFoundException.
    /// </summary>
    public static string OutcomeSymbol(this string id) {
      if (!OutcomeDefinitions.Instance.outcome.ContainsKey(id))
        throw new InvalidOperationException(string.Format("Outcome {0} not found", id));
      return OutcomeDefinitions.Instance.outcome[id].symbol;
    }

    public static string OutcomeLabel(this string id) {
      if (!OutcomeDefinitions.Instance.outcome.ContainsKey(id))
        throw new InvalidOperationException(string.Format("Outcome {0} not found", id));
      return OutcomeDefinitions.Instance.outcome[id].label;
    }
  }
}
