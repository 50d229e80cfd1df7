/*
 * Converts member values to and from invariant strings, choosing a format by type. Brushes are
 * stored as the color of a SolidBrush, images as Base64 of their encoded bytes, and string arrays
 * as comma-joined text. Enums are written as their integer value, and all other types go through
 * the TypeDescriptor converter for the type.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Evdavik.AppComposition.Markup
{
    public class SwitchConverter : ISwitchConverter
    {
        #region Methods

        public object StringToObject(Type SwitchType, string MemberValue)
        {
            if (MemberValue == null)
                return null;

            // A Brush is rebuilt as a SolidBrush from a color string such as "Red" or "255, 0, 0",
            // which is the form ObjectToString writes.
            if (typeof(Brush).IsAssignableFrom(SwitchType))
            {
                return new SolidBrush((Color)TypeDescriptor.GetConverter(typeof(Color)).ConvertFromInvariantString(MemberValue));
            }
            else if (typeof(Image).IsAssignableFrom(SwitchType))
            {
                return Image.FromStream(new MemoryStream(Convert.FromBase64String(MemberValue)));
            }
            else if (typeof(string[]) == SwitchType)
            {
                // Splitting keeps empty entries, so "a,,b" gives three elements, the middle one
                // empty.
                return MemberValue.Split(',');
            }

            return TypeDescriptor.GetConverter(SwitchType).ConvertFromInvariantString(MemberValue);
        }

        public string ObjectToString(Type SwitchType, object CustomValue)
        {
            if (CustomValue == null) return null;
            // Only a SolidBrush has a single color to write; any other brush gives an empty
            // string.
            if (typeof(Brush).IsAssignableFrom(SwitchType))
            {
                var brush = (CustomValue as SolidBrush);
                if (brush != null)
                {
                    return TypeDescriptor.GetConverter(typeof(Color)).ConvertToInvariantString(brush.Color);
                }
                else
                {
                    return string.Empty;
                }
            }
            else if (typeof(Image).IsAssignableFrom(SwitchType))
            {
                MemoryStream ms = new MemoryStream();

                var img = CustomValue as Image;
                // An image built in memory reports MemoryBmp as its raw format, and that format
                // has no encoder, so it is written as BMP instead. Images loaded from data keep
                // their original format.
                ImageFormat fmt = img.RawFormat;
                if (fmt.Guid == ImageFormat.MemoryBmp.Guid)
                    fmt = ImageFormat.Bmp;

                img.Save(ms, fmt);
                return Convert.ToBase64String(ms.ToArray(), Base64FormattingOptions.None);
            }
            else if (SwitchType.IsEnum)
            {
                // An enum is written as its number, e.g. a member with value 2 becomes "2". The
                // unboxing cast requires the enum to be int-based.
                return TypeDescriptor.GetConverter(typeof(int)).ConvertToInvariantString((int)CustomValue);
            }
            else if (SwitchType == typeof(string[]))
            {
                return string.Join(",", (string[])CustomValue);
            }
            else
            {
                return TypeDescriptor.GetConverter(CustomValue).ConvertToInvariantString(CustomValue);
            }
        }

        #endregion
    }
}
