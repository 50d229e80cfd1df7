/*
 * A credit facility with a remaining maximum, a settable unpaid amount and a priority.
 */
namespace norlebex.Immo.Simulation
{
	public interface IKreditFacility 
	{ 
		double RestMax { get; }
		double Unpaied { get; set; }
		double Priority { get; }
	}
}
