using System.Collections.Generic;

// Jahresabschluesse implements it (085 BoxMultiplikator takes the document's actual/plan years).
namespace teldarel.data
{
    /// <summary>Read-only sequence of financial statements (actual or plan years).</summary>
    public interface IJahresabschluesse : IEnumerable<Jahresabschluss>
    {
        Jahresabschluss erster();
        Jahresabschluss letzter();
        Jahresabschluss this[int index] { get; }
        int Length { get; }
        Jahresabschluss[] ToArray();
    }
}

