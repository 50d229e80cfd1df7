namespace Evdavik.Framework.Katalog {
  /// <summary>
  /// Basismetadatum für jedes Element, z.B. eine Variable.
  /// </summary>
  public interface IKatalogElement {
    /// <summary>
    /// Unique name of the element in its catalog.
    /// </summary>
    string Name { get; }

    /// <summary>
    /// A getter for the object, the getter should log exceptions when the conversion failed.
    /// Interesting is the stack trace what was the situation when the exception occurs.<br/>
    /// Die Konversionsmethode kann auch null zurückliefern. Beispielsweise wenn es Fehler gab.
    /// </summary>
    T GetObject<T> () where T:class;
  }

}
