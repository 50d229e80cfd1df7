namespace Evdavik.Framework.Katalog {
  /// <summary>
  /// Ein Wert, der von außen erst vorgeladen werden muss, weil die Konversion nicht seiteneffektfrei ist.
  /// </summary>
  public interface IAnonymKatalogElement {
    /// <summary>
    /// Loads the value before use, since its conversion may have side effects.
    /// </summary>
    void EnsureLoadObject();
    bool IsTypeKnown {get;}
    bool IsLoaded {get;}
  }
}
