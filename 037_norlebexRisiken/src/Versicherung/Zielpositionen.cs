using System.Collections.Generic;

namespace norlebex.Risiken.Versicherung
{
    /// <summary>The statement positions insurance premiums can be booked to (offered on the VWB page).</summary>
    public class Zielpositionen
    {
        public string Position { get; }
        public Zielpositionen(string position) { Position = position; }

        public static readonly IReadOnlyList<Zielpositionen> All = new[]
        {
            new Zielpositionen("aoaufwendungen"),
            new Zielpositionen("sonstigeAufwendungen"),
            new Zielpositionen("aoertraege"),
            new Zielpositionen("sonstigeErtraege"),
        };
    }
}
