using System;
using Evdavik;
using teldarel.data;

namespace norlebex.Risiken.Versicherung
{
    /// <summary>The insurance categories from the program catalogue (entry "Versicherungskategorien").</summary>
    public static class VersicherungExtension
    {
        public static readonly Key<Cat, versicherungskategorien> katalogkey = new Key<Cat, versicherungskategorien>("Versicherungskategorien");

        /// <summary>The catalogue's categories, or none when the catalogue has no entry.</summary>
        public static versicherungskategorien versicherungskategorien
        {
            get
            {
                versicherungskategorien k = null;
                try { k = Evdavik.Services._CentralServices.Catalog(Central.Instance)?.Get(katalogkey); } catch (Exception) { }
                return k ?? new versicherungskategorien();
            }
        }
    }
}
