/*
 * Labels result positions by name with a label, a number style and a formatter for each grading,
 * and suggests a display-position tree to arrange them.
 */
using System.Collections.Generic;
using Evdavik.Framework.Simulation;

namespace Evdavik.Formatting {
  public interface IResultPositionLabel {
    string PositionLabel(string name, FormatGrading grading);
    numberstyle PositionStyle(string name);
    INumberFormat<double> PositionFormatter(string name, FormatGrading grading);

    IEnumerable<IDisplayPosition> SuggestedStructure();
  }
}
