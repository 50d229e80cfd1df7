/*
 * Collects generated HTML text together with the images it refers to, and hands out numbered file
 * names for those images.
 */
using System.Collections.Generic;
using System.Text;
using System.Drawing;

namespace Evdavik.Elements.Table
{
    public class HtmlImage
    {
        public System.Drawing.Image image;
        public string filename;
        public string keyword;
    }
    public class HtmlOutput
    {
        public StringBuilder htmltext;
        public List<HtmlImage> images;
        public string filename_pattern;

        public int bildnr;
        public HtmlOutput()
        {
            images = new List<HtmlImage>();
            htmltext = new StringBuilder();
            filename_pattern = string.Format("graph{{0:000}}.png");
        }

        /// <summary>
        /// The counter is incremented before formatting, so the first name is graph001.png and the
        /// second graph002.png.
        /// </summary>
        public string CreateFileName()
        {
            bildnr++;
            return string.Format(filename_pattern, bildnr);
        }
    }
}
