/*
 * Mutable catalog over IReadOnlyCatalog: it adds elements singly or in bulk, clears them,
 * enumerates them and looks one up by catalog ID.
 */
using System.Collections.Generic;
using Evdavik.Framework.Katalog;

namespace Evdavik.Framework.Katalog {
  public interface IKatalog : IReadOnlyCatalog {
    void AddRange(IEnumerable<IKatalogElement> elements);
    void Add(IKatalogElement elements);

    void Clear();

    IKatalogElement this[IDType<Cat> key] { get; }

    IEnumerable<IKatalogElement> Elements { get; }
  }
}
