/*
 * Builds 3D histograms for one requested result: it finds every drop-zone item with the same name
 * and alternative, copies each item's per-loop vector into a buffer, lets
 * Histogram3DCreationService process all buffers together, and stores each histogram on the
 * summary of its item.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;
using Evdavik.Sim;

namespace Evdavik
{
  namespace Aggr
  {
    public class Hist3DResult : DropZone.IResultItem
    {
      ResultName m_name;
      readonly DropZone.DropZone m_dropzone;
      readonly bool m_skipzeros;
      /// <summary>
      /// Returning null keeps this item out of lookups that, like ProduceResult, filter on a
      /// non-null ResultName.
      /// </summary>
      public IResultName ResultName
      {
        get { return null; }
      }
      public Hist3DResult(ResultName lastMemberPosition, DropZone.DropZone dropzone, bool skipzeros)
      {
        m_name = lastMemberPosition;
        m_dropzone = dropzone;
        m_skipzeros = skipzeros;
      }
      public void ProduceResult(ResultParam param)
      {
        // alle Voktore zu 3D-Histogramm
        List<ILoopValue<double>> targets = new List<ILoopValue<double>>();
        // Matching ignores the period, so a result observed in periods 0 to 4 yields five vectors;
        // the cast throws if an item's name is not a ResultName.
        foreach (IResultItem item in m_dropzone.GetResultItems().Where(x => x.ResultName != null).Where<IResultItem>(x => ((ResultName)x.ResultName).Name == m_name.Name && ((ResultName)x.ResultName).Alternative == m_name.Alternative))
        {
          // An item is used as ILoopValue directly or through AsLoopValue of an IValueTarget; if
          // neither works, the method throws.
          var target = item as ILoopValue<double>;
          if (target == null)
          {
            IValueTarget<double> t = item as IValueTarget<double>;
            if (t != null)
            {
              target = t.AsLoopValue;
            }
            if (target == null)
            {
              throw new System.InvalidOperationException(string.Format("target for {0} found, but not wellconfigured as LoopValue", item.ResultName));
            }
          }
          targets.Add(target);
        }
        if (targets.Count == 0)
        {
          // kein Ergebnis. Wir sind hier, wenn die Summenvektoren nicht angelegt sind. (z.B. MonteCarloSim fuer die PE)
          return;
        }
        // List to BufVector[]
        BufVector[] targets_buf = new BufVector[targets.Count];
        for (int i = 0; i < targets.Count; i++)
        {
          // Each buffer is sized to param.vector.data.Length before the item's values are copied
          // in.
          BufVector b = new BufVector(param.vector.data.Length);
          targets[i].GetVector(b);
          targets_buf[i] = b;
        }
        DropZone.Results.RawHistogram[] result = new DropZone.Results.Histogram3DCreationService().UnsortedVector(targets_buf, m_skipzeros);
        for (int i = 0; i < targets.Count; i++)
        {
          // result[i] belongs to targets[i], so each summary gets the histogram built from its own
          // vector.
          param.results.CreateSummary(targets[i].Name).Histogram2 = new histogram() { skipzeros = m_skipzeros, Scale = result[i].scale, cluster = result[i].cluster };
        }
      }
    }
  }
}
