/*
 * Exposes a MinRegular value and an array of Niveaus doubles.
 */
namespace Evdavik.DropZone
{
    public interface IFinalRequestedNiveaus
    {
        double MinRegular { get; }
        double[] Niveaus();
    }
}
