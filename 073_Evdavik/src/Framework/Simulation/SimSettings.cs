using Evdavik.DropZone;

namespace Evdavik.Framework.Simulation {
  /// <summary>
  /// Run settings a frame builds its SimSetup from (see ISimOptions.CreateSimSettings): loops,
  /// threads, data options and the requested quantile levels.
  /// </summary>
  public class SimSettings {
    public SimSettings(int loops, int numThreads, SimOptions options, IRequestedNiveaus niveaus) {
      Loops = loops;
      NumThreads = numThreads;
      Options = options;
      Niveaus = niveaus;
    }

    public int Loops { get; set; }
    public int NumThreads { get; set; }
    public SimOptions Options { get; set; }
    public IRequestedNiveaus Niveaus { get; set; }
  }
}
