using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{

    /// <summary>
    /// The caller sets Origin. The element writes Y as an offset from its own top, or NaN when
    /// Origin is not supported.
    /// </summary>
    public class AlignArg
    {
        public readonly FlowLayout layout;
        public LineAlignment Origin;
        public float Y;

        public AlignArg(FlowLayout fl)
        {
            layout = fl;
            Origin = LineAlignment.Top;
            this.Y = 0;
        }
    }

    /// <summary>
    /// Arguments pour le layout
    /// </summary>
    public readonly struct FlowLayout
    {
        public readonly Graphics g;

        /// <summary>
        /// longueur de ligne imposée (!= 0 pour placement de formule à l'intérieur d'une cellule)
        /// </summary>
        public readonly float EnforcedWidth;

        public FlowLayout(Graphics g, float enforcedWith, bool breakWordOnly)
        {
            this.g = g;
            EnforcedWidth = enforcedWith;
            BreakWordOnly = breakWordOnly;
        }

        /// <summary>
        /// permettre de forcer le retour à la ligne
        /// </summary>
        public readonly bool BreakWordOnly;
    }
}
