/*
 * Gives each simulation period a name at a chosen grading, and a date.
 */
using System;

namespace Evdavik.Formatting {
  public interface IPeriodLabel {
    string NumberToName(int simulationPeriod, FormatGrading grading);
    DateTime Date(int simulationPeriod);
  }
}
