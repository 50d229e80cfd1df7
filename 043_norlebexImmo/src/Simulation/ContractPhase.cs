/*
 * A contract phase is a length in months plus its kind. Reset returns the same object so recycled
 * phases are set in one call, and _Months_ gives interval lists the length.
 */
namespace norlebex.Immo.Simulation
{
    public class ContractPhase
    {
        public int months { get; private set; }
        public cphase option { get; private set; }
        public ContractPhase Reset(int months, cphase option)
        {
            this.option = option;
            this.months = months;
            return this;
        }
        public override string ToString()
        {
            return $"{option} {months} Monate";
        }
        public static int _Months_(ContractPhase c) { return c.months; }
    }
}
