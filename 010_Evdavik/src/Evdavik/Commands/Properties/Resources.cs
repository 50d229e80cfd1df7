/*
 * Supplies the command icons. Every property draws a fresh 16x16 bitmap with a transparent
 * background and a steel-blue square outline, so each read returns a new image.
 */
using System.Drawing;

namespace Evdavik.Commands.Properties
{
    /// <summary>
    /// Default command icons (the original icon resources are not available): each is a plain
    /// 16x16 placeholder image.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap Placeholder()
        {
            var b = new Bitmap(16, 16);
            using (var g = Graphics.FromImage(b))
            {
                g.Clear(Color.Transparent);
                // The rectangle starts at 2,2 with a size of 11 and so reaches pixel 13, leaving
                // two transparent pixels on every side.
                g.DrawRectangle(Pens.SteelBlue, 2, 2, 11, 11);
            }
            return b;
        }

        internal static Image[] Placeholders(int count)
        {
            var images = new Image[count];
            // Returns count separate bitmaps. A count of 0 gives an empty array, and a negative
            // count throws when the array is created.
            for (int i = 0; i < count; i++) images[i] = Placeholder();
            return images;
        }

        /// <summary>
        /// Nothing is cached: each getter builds a new bitmap on every access.
        /// </summary>
        internal static Bitmap NewDocumentHS => Placeholder();
        internal static Bitmap openHS => Placeholder();
        internal static Bitmap saveHS => Placeholder();
        internal static Bitmap PrintHS => Placeholder();
        internal static Bitmap PrintPreviewHS => Placeholder();
        internal static Bitmap PrintSetupHS => Placeholder();
        internal static Bitmap CopyHS => Placeholder();
        internal static Bitmap PasteHS => Placeholder();
        internal static Bitmap CutHS => Placeholder();
        internal static Bitmap EditInformationHS => Placeholder();
        internal static Bitmap Edit_UndoHS => Placeholder();
        internal static Bitmap Edit_RedoHS => Placeholder();
        internal static Bitmap Help => Placeholder();
    }
}
