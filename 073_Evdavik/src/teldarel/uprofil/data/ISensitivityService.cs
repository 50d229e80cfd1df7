/*
 * Analyze turns a read-only snapshot into sensitivities: labels, a Stimulant array, and separate
 * Sensitivity results for Umsatzrendite, GvSt and EBIT.
 */
using Evdavik.Framework.Snapshot;

namespace teldarel.uprofil.data
{
   public interface ISensitivities
   {
      string[] Labels { get; }
      Sensitivity[] Stimulant { get; }

      Sensitivity SensitivitaetUmsatzrendite();
      Sensitivity SensitivitaetGvSt();
      Sensitivity SensitivitaetEBIT();
   }

   public interface ISensitivityService
   {
      ISensitivities Analyze(IReadonlySnapshot snaphot);
   }
}
