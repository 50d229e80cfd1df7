/*
 * Read access to stored results: stages, vectors, boolean condition series and counts of true
 * conditions, optionally excluding one stage.
 */
using System.Collections.Generic;

namespace Evdavik.Sim
{
  public interface IResultBlob
  {
    int[] GetStage();

    int StageCount(int ID);

    double[] GetVector(int index);

    IEnumerable<bool> GetCondition(int index);

    double CountTrueCondition(int index);

    double CountTrueCondition(int index, int stageToExclude);
  }
}
