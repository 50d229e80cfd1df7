/*
 * Holds two contracts: a displayable result-position tree node with a name, label, children and
 * ignore flag, and simulation options that build SimSettings.
 */
using System.Collections.Generic;

namespace Evdavik.Framework.Simulation {
  public interface IDisplayPosition {
    string Name { get; }
    string Label { get; }
    IEnumerable<IDisplayPosition> Children { get; }
    bool Ignore { get; }
  }


  public interface ISimOptions {
    int loops { get; }
    int NumThreads { get; }
    bool MemOptQuantil { get; }
    bool HardDisk { get; }
    bool HalfPrec { get; }
    SimSettings CreateSimSettings();
  }
}
