using System.Drawing.Imaging;
using System.IO;

namespace Evdavik.Render
{
    /// <summary>
    /// parameters for producing image files
    /// </summary>
    public class HTMLFormatArguments
    {
        /// <summary>
        /// create arguments containing a file prefix, a file extension, image directory and where to store the image temporary
        /// </summary>
        /// <param name="prefix">prefix of the file</param>
        /// <param name="extension">extension of the image file</param>
        /// <param name="imagepath">where to store image</param>
        public HTMLFormatArguments(string prefix, string extension, DirectoryInfo imagepath)
        {
            // Numbering starts at 1, so the first file is e.g. prefix "img", extension "png" gives
            // "img1.png".
            imagenumber = 1;
            this.imagepath = imagepath;
            this.prefix = prefix;
            this.extension = extension;
        }

        /// <summary>
        /// create filename by incrementing a counter and return absolute filename
        /// </summary>
        /// <returns>absolute filename</returns>
        public string CreateFileName() => Path.Combine(imagepath.FullName, string.Format("{0}{1}.{2}", prefix, imagenumber++, extension));

        /// <summary>
        /// returns the just created filename _without_ a path, to append to an HTML img tag
        /// </summary>
        /// <returns>pure filename</returns>
        public string LastPureFileName() => prefix + (imagenumber - 1) + "." + extension;

        #region Fields

        /// <summary>
        /// image format also, if "jpg", "tif" etc is passed at "extension" parameter, depending on image format, there may occurs an exception on save if format cannot create the quality therefore png is default
        /// </summary>
        public ImageFormat imageformat = ImageFormat.Png;

        /// <summary>
        /// counter for filenames, increased by CreateFilename (see)
        /// </summary>
        protected int imagenumber;

        /// <summary>
        /// image directory
        /// </summary>
        protected readonly DirectoryInfo imagepath;

        /// <summary>
        /// file prefix
        /// </summary>
        protected readonly string prefix;

        /// <summary>
        /// image file extension
        /// </summary>
        protected readonly string extension;

        #endregion Fields
    }
}
