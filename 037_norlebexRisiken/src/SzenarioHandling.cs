/*
 * Lists three ways scenarios can be handled: Independent, MaximumOnly or Simultaneous.
 */
namespace norlebex.Risiken
{
    public enum SzenarioHandling
    {
        Independent,
        MaximumOnly,
        Simultaneous
    }
}
