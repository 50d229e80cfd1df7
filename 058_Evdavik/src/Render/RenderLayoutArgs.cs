/*
 * Carries the drawing surface and page dimensions that a layout pass hands to RenderInfo.render,
 * plus flags for printing and landscape. SetLandscape rotates the page dimensions in place, once,
 * and only while printing.
 */
using System.Drawing;

namespace Evdavik.Render
{
    public class RenderLayoutArgs
    {
        public Graphics g;
        public float pagewidth;
        public float firstpageheight;
        public float defaultpageheight;
        public bool printing;
        public bool landscape;

        public RenderLayoutArgs(Graphics g, float pagewidth, float firstpageheight, float defaultpageheight = 0, bool printing = false, bool landscape = false)
        {
            this.g = g;
            this.pagewidth = pagewidth;
            this.firstpageheight = firstpageheight;
            // A default height of 0 means every page uses the first page height.
            if (defaultpageheight != 0)
                this.defaultpageheight = defaultpageheight;
            else
                this.defaultpageheight = firstpageheight;
            this.landscape = landscape;
            this.printing = printing;
        }

        public void SetLandscape()
        {
            // The landscape flag stops a second swap. For example, width 500 with first height 800
            // becomes width 800 with both heights 500, and any separate defaultpageheight is lost.
            if (this.printing && !this.landscape)
            {
                var tmp = this.firstpageheight;
                this.firstpageheight = this.pagewidth;
                this.defaultpageheight = this.pagewidth;
                this.pagewidth = tmp;
                this.landscape = true;
            }
        }
    }
}
