/*
 * Converts between AppIcon records, which hold a name and a Base64 PNG string, and images.
 * ToAppIcon encodes one image, and FromAppIcon decodes a sequence of records into an ImageList,
 * keyed by each record's name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

namespace Evdavik.AppComposition.Markup
{
    public static class SwitchAppIcon
    {
        public static AppIcon ToAppIcon(string name, Image image)
        {
            string imagestring = null;
            // A null image gives an AppIcon whose ImageCode is null. _FromAppIcon turns that into
            // a null image, and FromAppIcon then leaves it out of the list.
            if (image != null)
            {
                MemoryStream ms = new MemoryStream();
                image.Save(ms, ImageFormat.Png);
                imagestring = Convert.ToBase64String(ms.ToArray(), Base64FormattingOptions.None);
            }
            return new AppIcon() { name = name, ImageCode = imagestring };
        }

        public static void FromAppIcon(IEnumerable<AppIcon> icons, ImageList imagelist)
        {
            foreach (var icon in icons)
            {
                var image = _FromAppIcon(icon);
                if (image != null)
                    imagelist.Images.Add(icon.name, image);
            }
        }

        private static Image _FromAppIcon(AppIcon ai)
        {
            if (string.IsNullOrEmpty(ai.ImageCode)) return null;

            // The stream is left open; GDI+ expects the stream to stay open
            // while the image is used.
            var ms = new MemoryStream(Convert.FromBase64String(ai.ImageCode));
            return Image.FromStream(ms);
        }
    }
}
