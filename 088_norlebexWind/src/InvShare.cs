/*
 * Plain data pair of a quarter label string and its share as a double.
 */
namespace norlebex.Wind
{
  public class InvShare
  {
    public string quartal { get; set; }
    public double share { get; set; }
  }
}
