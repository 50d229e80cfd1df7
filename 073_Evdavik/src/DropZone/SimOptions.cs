using System;

namespace Evdavik.DropZone {

  /// <summary>
  /// Simulationsoptionen bei der Datenhaltung 
  /// </summary>
  [Flags]
  public enum SimOptions {
    /// <summary>
    /// Flags combine, for example HardDisk | HalfPrec = 3.
    /// </summary>
    none = 0,
    /// <summary>
    /// Speichermedium ist die Festplatte
    /// </summary>
    HardDisk = 1,
    /// <summary>
    /// Halbe Genauigkeit in den Datenstrukturen (ggf auf der HArdisk)
    /// </summary>
    HalfPrec = 2,
    /// <summary>
    /// Optimierung des Speicherbedarfs für Quantilsstatistiken
    /// </summary>
    MemOptQuantil = 4,
    /// <summary>
    /// Alle Werte behalten (volle Datenerhebung)
    /// </summary>
    KeepAll = 8,
    // names the DropZone reads the same settings under
    None = none,
    AllowFileBuffer = HardDisk,
    SingleBuffer = HalfPrec,
    MedianQuantilShortened = MemOptQuantil
  }
}
