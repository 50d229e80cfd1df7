/*
 * Contracts for children bound to a Risiko or a Risikokategorie, plus delegates for tab item
 * clicks and per-year validity checks.
 */
namespace norlebex.Risiken
{
    public interface IRisikoChild
    {
        teldarel.data.Risiko Risiko { get; set; }
        void SetTabItems(TabItems items, int CurSel);
    }

    public interface IRisikoKategorieChild
    {
        teldarel.data.Risikokategorie RisikoKategorie { get; set; }
    }

    public delegate void TabItemClickHandler(TabItem sender);

    public delegate bool ValidForYearFunc(int year);
}
