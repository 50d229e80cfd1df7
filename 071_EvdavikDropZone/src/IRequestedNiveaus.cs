/*
 * Exposes all Niveaus as doubles and creates an IFinalRequestedNiveaus.
 */
namespace Evdavik.DropZone
{
    public interface IRequestedNiveaus
    {
        double[] All { get; }
        IFinalRequestedNiveaus CreateFinal();
    }
}
