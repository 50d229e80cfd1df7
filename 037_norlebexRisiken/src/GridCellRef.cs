namespace norlebex.Risiken
{
    /// <summary>A grid cell together with the position id of its row (FormEditJahresabschluss.FillColumn).</summary>
    internal sealed class u<TCell, TId>
    {
        public readonly TCell Cell;
        public readonly TId id;
        public u(TCell cell, TId id) { Cell = cell; this.id = id; }
    }
}
