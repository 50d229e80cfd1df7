/*
 * Layers the distribution contract: DrawLocked(), then Draw(), then Draw at a given level, then a
 * settable Generator.
 */
namespace Evdavik.Destiny
{

    public interface IDistribution: IIntervalDistribution
    {
        Generator Generator { get; set; }
    }

    public interface IIntervalDistribution: IDrawingDistribution
    {
        double Draw(double niveau);
    }

    public interface IDrawingDistribution: IDrawing
    {
        double Draw();
    }

    public interface IDrawing
    {
        double DrawLocked();
    }
}
