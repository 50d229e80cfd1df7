using System;
using System.Linq;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Evdavik.FlowLayoutDoc
{
    /// <summary>
    /// Class generating a bitmap from flowlayout element, it provides the graphics for the element layouting and drawing,
    /// as well as the graphics for the image creation
    /// </summary>
    public class ScreenCompatibleBitmap
    {
        Graphics m_Graphics;
        Bitmap m_bitmap;
        IntPtr m_memdc;
        IntPtr m_hbmp;


        [DllImport("Gdi32.dll", CharSet = CharSet.Auto)]
        extern static IntPtr CreateCompatibleBitmap(IntPtr hdc, int nWidth, int nHeight);

        [DllImport("Gdi32.dll", CharSet = CharSet.Auto)]
        extern static IntPtr CreateCompatibleDC(IntPtr hdc);

        [DllImport("Gdi32.dll", CharSet = CharSet.Auto)]
        extern static IntPtr SelectObject(IntPtr hdc, IntPtr obj);

        [DllImport("Gdi32.dll", CharSet = CharSet.Auto)]
        extern static bool DeleteDC(IntPtr handle);

        [DllImport("Gdi32.dll", CharSet = CharSet.Auto)]
        extern static bool DeleteObject(IntPtr handle);



        /// <summary>
        /// Provides graphics for drawing and graphics for image creation
        /// </summary>
        /// <param name="g"></param>
        /// <param name="sz"></param>
        public ScreenCompatibleBitmap(Graphics g, Size sz)
        {
            // The HDC must be released before the Graphics is used again. FromHbitmap makes a GDI+
            // bitmap from the compatible bitmap, so the bitmap matches the screen format.
            IntPtr hdc = g.GetHdc();
            m_memdc = CreateCompatibleDC(hdc);
            IntPtr bmp = CreateCompatibleBitmap(hdc, sz.Width, sz.Height);
            m_hbmp = bmp;
            SelectObject(m_memdc, bmp);
            g.ReleaseHdc(hdc);

            m_bitmap = Image.FromHbitmap(bmp);
            m_Graphics = Graphics.FromImage(m_bitmap);

            // Copies the rendering settings so the image looks like the screen output.
            m_Graphics.SmoothingMode = g.SmoothingMode;
            m_Graphics.TextRenderingHint = g.TextRenderingHint;

        }

        public Graphics Graphics => this.m_Graphics;
        public Image Image => this.m_bitmap;

        /// <summary>
        /// This is a plain method, not IDisposable, so callers must call it explicitly.
        /// </summary>
        public void Dispose()
        {
            m_Graphics.Dispose();
            m_bitmap.Dispose();
            DeleteDC(m_memdc);
            DeleteObject(m_hbmp);
        }

        public void ImageToClipboard()
        {
            // Clear comes first so that no stale formats stay next to the new bitmap.
            Clipboard.Clear();
            Clipboard.SetData(DataFormats.Bitmap, Image);
        }
    }
}
