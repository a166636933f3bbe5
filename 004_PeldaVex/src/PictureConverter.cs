using System.Windows.Forms;
using System.Drawing;
using stdole;

namespace PeldaVex
{
    /// <summary>
    /// Derives from AxHost only to reach its protected static picture converters. The private
    /// constructor keeps it from being instantiated.
    /// </summary>
    public class PictureConverter : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Private constructor so no inadvertant instantiations can occur.
        /// </summary>
        private PictureConverter() : base(string.Empty)
        {
        }

        // Part One : Image -> IPictureDisp

        /// <summary>
        /// Converts an System.Drawing.Image into an IPictureDisp.
        /// </summary>
        /// <param name="image">The Image to convert.</param>
        /// <returns>A stdole.IPictureDisp.</returns>
        public static IPictureDisp ImageToPictureDisp(Image image)
        {
            // A managed picture: AxHost's OLE converter has no body under Mono.
            return new StdPicture(image);
        }

        /// <summary>
        /// Converts an System.Drawing.Icon into an IPictureDisp.
        /// </summary>
        /// <param name="icon">The Icon to convert.</param>
        /// <returns>A stdole.IPictureDisp.</returns>
        public static IPictureDisp IconToPictureDisp(Icon icon)
        {
            // The icon goes through a Bitmap because the converter takes an Image.
            return ImageToPictureDisp(icon.ToBitmap());
        }


        // Part Two : IPictureDisp -> Image

        /// <summary>
        /// Converts an IPictureDisp back to an Image.
        /// </summary>
        /// <param name="picture">The IPictureDisp to convert un.</param>
        /// <returns>A System.Drawing.Image.</returns>
        public static Image PictureDispToImage(IPictureDisp picture)
        {
            // Returns what AxHost's converter yields for the given picture.
            return GetPictureFromIPicture(picture);
        }
    }
}
