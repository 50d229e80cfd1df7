/*
 * A SimpleSampler that fills its own number from a distribution; the dispensation arguments are
 * not read. Draw and DrawLocked store a fresh value. ModifyInputUniform treats the current number
 * as a level and replaces it with the distribution's value at that level.
 */
namespace Evdavik.Destiny
{
    /// <summary>
    /// 
    /// Zufallsgenerator, der eine Verteilung im Sample ablegt
    /// 
    /// </summary>
    public class SimpleDrawingSampler: SimpleSampler , IDrawingSampler
    {
        readonly IDistribution m_distribution;

        public SimpleDrawingSampler(IDistribution distribution, Sim.Competence compentence) : base(compentence)
        {
            m_distribution = distribution;
        }

        public void Draw(IDispensation disp)
        {
            number = m_distribution.Draw();
        }

        public void DrawLocked(IDispensation disp)
        {
            number = m_distribution.DrawLocked();
        }

        public void ModifyInputUniform(IDispensation disp)
        {
            // The current number must already hold a level in [0,1], for example from an earlier
            // uniform draw, for the level-based Draw to map it.
            number = m_distribution.Draw(number);
        }
    }
}
