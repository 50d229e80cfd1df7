/*
 * Converts style values to and from culture-independent text for XML storage. Strings pass through
 * unchanged, other types go through a component-model TypeConverter, and images are stored as PNG
 * in Base64. StyleType chooses the converter for each style.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
namespace Evdavik.Styles
{
	public abstract class StyleConverter
	{
		public abstract string ToInvariantString(Object obj);
		public abstract Object FromInvariantString(string text);
	}
	public class StringConverter : StyleConverter
	{
		public override string ToInvariantString(object obj)
		{
			if ( obj == null )
				return null;
			// Null maps to null, and a non-string value throws InvalidOperationException.
			if (!(obj is string))
				throw new InvalidOperationException();
			return (string)obj;
		}
		public override object FromInvariantString(string text)
		{
			return text;
		}
	}
	public class GenericConverter : StyleConverter
	{
		System.ComponentModel.TypeConverter t;
		readonly Type targetType;
		public GenericConverter(System.ComponentModel.TypeConverter t, Type TargetType)
		{
			this.t = t;
			targetType = TargetType;
		}
		public override string ToInvariantString(object obj)
		{
			return this.t.ConvertToInvariantString(obj);
		}
		public override object FromInvariantString(string text)
		{
			// Any conversion failure yields null instead of an exception.
			try
			{
				return this.t.ConvertFromInvariantString(text);
			}
			catch (Exception)
			{
				return null;
			}
		}
	}
	public class Base64Converter : StyleConverter
	{
		public Base64Converter()
		{
		}
		public override string ToInvariantString(Object obj)
		{
			if ( obj == null )
				return null;
			MemoryStream ms = new MemoryStream();
			Image i = obj as Image;
			// Every image is written as PNG whatever its original format.
			i.Save(ms, ImageFormat.Png);
			return Convert.ToBase64String(ms.ToArray(), Base64FormattingOptions.None);
		}
		public override Object FromInvariantString(string text)
		{
			Image i;
			if (string.IsNullOrEmpty(text))
			{
				i = null;
			}
			else
			{
				// Invalid Base64 throws FormatException, which the StyleClass loader catches and
				// reports.
				byte[] rawImageData = Convert.FromBase64String(text);
				MemoryStream ms = new MemoryStream(rawImageData);
				// The image is copied into a new Bitmap and the source is disposed, because an
				// image from Image.FromStream needs its stream open while the copy does not.
				using (Image source = Image.FromStream(ms))
				{
					i = new Bitmap(source);
				}
				ms.Close();
			}
			return i;
		}
	}
}
