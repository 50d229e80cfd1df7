using System.Drawing;

namespace Evdavik.BasicApp.Properties
{
    /// <summary>
    /// Icons of the local tab strip (the original icon resources are not available): plain
    /// placeholder images.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap services => Evdavik.Commands.Properties.Resources.Placeholder();
        internal static Bitmap Table => Evdavik.Commands.Properties.Resources.Placeholder();
        internal static Bitmap Filter => Evdavik.Commands.Properties.Resources.Placeholder();
    }
}
