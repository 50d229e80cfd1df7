using static Evdavik.Central;

namespace Evdavik.DropZone{
    /// <summary>
    ///     Derived class of <see cref="BufTable" /> for single precision.
    /// </summary>
    internal class BufSingleTable : BufTable{
        /// <summary>
        ///     BufSingleTable constructor.
        /// </summary>
        public BufSingleTable(int loops, IBufRowDefinition def) : base(loops, def){
        }

        /// <summary>
        ///     Create a <see cref="BufSingleRow" /> object.
        /// </summary>
        /// <returns>
        ///     <see cref="BufSingleRow" /> object.
        /// </returns>
        public override BufRow CreateRow(){
            // The count is read from the definition on every call, so each new row takes whatever
            // the definition reports at that moment.
            return new BufSingleRow(m_def.VariableCount);
        }
    }

    /// <summary>
    ///     Derived class of <see cref="BufTable" /> for double precision.
    /// </summary>
    internal class BufDoubleTable : BufTable{
        /// <summary>
        ///     BufDoubleTable constructor.
        /// </summary>
        public BufDoubleTable(int loops, IBufRowDefinition def) : base(loops, def){
        }

        /// <summary>
        ///     Create a <see cref="BufDoubleRow" /> object.
        /// </summary>
        /// <returns>
        ///     <see cref="BufDoubleRow" /> object.
        /// </returns>
        public override BufRow CreateRow(){
            // This table only creates double-precision rows; the single-precision table is the one
            // that creates BufSingleRow.
            return new BufDoubleRow(m_def.VariableCount);
        }
    }
}
