// Stand-in for stdole's OLE picture: a managed picture that carries its image.
using System.Drawing;

namespace stdole
{
    public interface IPictureDisp
    {
        int Width { get; }
        int Height { get; }
    }

    public partial class StdPicture : IPictureDisp
    {
        public StdPicture(Image image)
        {
            Image = image;
        }

        public Image Image { get; private set; }

        public int Width { get { return Image.Width; } }

        public int Height { get { return Image.Height; } }
    }
}
