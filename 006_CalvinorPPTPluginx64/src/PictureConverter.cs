using System.Drawing;

namespace CalvinorPPTPlugin_x64
{
    /// <summary>
    /// The add-in's pictures come from PeldaVex's converter, which serves every add-in.
    /// </summary>
    public class PictureConverter
    {
        public static stdole.IPictureDisp ImageToPictureDisp(Image image)
        {
            return PeldaVex.PictureConverter.ImageToPictureDisp(image);
        }

        public static stdole.IPictureDisp ImageToPicture(Image image)
        {
            return PeldaVex.PictureConverter.ImageToPictureDisp(image);
        }
    }
}
