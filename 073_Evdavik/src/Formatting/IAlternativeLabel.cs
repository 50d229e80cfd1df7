/*
 * Turns an alternative's number into a name at a chosen grading.
 */
namespace Evdavik.Formatting {
  public interface IAlternativeLabel {
    string NumberToName(int number, FormatGrading grading);
    int DefaultCount { get; }
  }
}
