using System.IO;
using System.Windows.Media.Imaging;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// The picture of the model that a project file carries after its window layout, so the file
    /// can be shown without opening it.
    /// </summary>
    public static class FileImage
    {
        /// <summary>
        /// Writes the image as PNG bytes after their count; a missing image is a count of 0.
        /// </summary>
        public static void WriteImageUI(BinaryWriter stream, BitmapSource image)
        {
            if (image == null)
            {
                stream.Write(0);
                return;
            }

            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(image));
            using (var png = new MemoryStream())
            {
                encoder.Save(png);
                stream.Write((int)png.Length);
                stream.Write(png.ToArray());
            }
        }
    }
}
