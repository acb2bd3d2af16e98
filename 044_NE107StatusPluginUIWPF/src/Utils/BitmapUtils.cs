/*
 * Converts images between GDI+ Bitmap and WPF BitmapSource in both directions. From WPF to GDI+,
 * the source is encoded as a BMP into a memory stream and decoded again. From GDI+ to WPF, the
 * pixels are locked and copied straight into a BitmapSource. For that copy, the GDI+ pixel format
 * is translated and any palette is rebuilt as WPF colors.
 */
using HMI.UI.Utils;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace NE107StatusPlugin.UI.WPF.Utils
{
    public static class BitmapUtils
    {
        public static Bitmap BitmapSource2Bitmap(BitmapSource bitmapSource)
        {
            Bitmap bitmap;
            using (var memory = new MemoryStream())
            {
                var encoder = new BmpBitmapEncoder();
                encoder.Frames.Add(BitmapFrame.Create(bitmapSource));
                encoder.Save(memory);
                // A GDI+ Bitmap read from a stream needs that stream to stay open, so the outer
                // Bitmap copies the pixels before the using block disposes the memory stream.
                bitmap = new Bitmap(new Bitmap(memory));
            }
            return bitmap;
        }

        public static BitmapSource GetBitmapSource(this Bitmap image)
        {
            var rect = new Rectangle(0, 0, image.Width, image.Height);
            // The bits are locked in the image's own pixel format, so the raw bytes match the WPF
            // format that ConvertPixelFormat picks for the same image.
            var bitmapData = image.LockBits(rect, ImageLockMode.ReadOnly, image.PixelFormat);

            try
            {
                BitmapPalette palette = null;

                // Only indexed images have palette entries; for other images the palette stays
                // null, which BitmapSource.Create accepts for non-indexed formats.
                if (image.Palette.Entries.Length != 0)
                {
                    palette = new BitmapPalette((from entry in image.Palette.Entries
                                                 select System.Windows.Media.Color.FromArgb(entry.A, entry.R, entry.G, entry.B)).ToList());
                }

                // The buffer size is stride times height, and stride includes row padding; for
                // example, a 10 by 5 24bpp image has 30 bytes of pixels per row, padded to a
                // stride of 32, so 160 bytes are copied.
                return BitmapSource.Create(image.Width, image.Height, 
                                           image.HorizontalResolution, image.VerticalResolution,
                                           ConvertPixelFormat(image.PixelFormat), palette,
                                           bitmapData.Scan0, bitmapData.Stride * image.Height, bitmapData.Stride);
            }
            finally
            {
                // Unlocking in finally releases the bits even when BitmapSource.Create throws.
                image.UnlockBits(bitmapData);
            }
        }

        /// <summary>
        /// GDI+ stores 24bpp and 32bpp pixels in blue-green-red byte order, which is why the Rgb
        /// and Argb formats map to WPF's Bgr and Bgra formats.
        /// </summary>
        private static System.Windows.Media.PixelFormat ConvertPixelFormat(System.Drawing.Imaging.PixelFormat sourceFormat)
        {
            switch(sourceFormat)
            {
                case System.Drawing.Imaging.PixelFormat.Format24bppRgb:
                    return PixelFormats.Bgr24;
                case System.Drawing.Imaging.PixelFormat.Format32bppArgb:
                    return PixelFormats.Bgra32;
                case System.Drawing.Imaging.PixelFormat.Format32bppRgb:
                    return PixelFormats.Bgr32;
                case System.Drawing.Imaging.PixelFormat.Format1bppIndexed:
                    return PixelFormats.Indexed1;
                case System.Drawing.Imaging.PixelFormat.Format4bppIndexed:
                    return PixelFormats.Indexed4;
                case System.Drawing.Imaging.PixelFormat.Format8bppIndexed:
                    return PixelFormats.Indexed8;
                case System.Drawing.Imaging.PixelFormat.Format16bppRgb555:
                    return PixelFormats.Bgr555;
                case System.Drawing.Imaging.PixelFormat.Format16bppRgb565:
                    return PixelFormats.Bgr565;
            }
            // Any format not listed here gets a default PixelFormat.
            return new System.Windows.Media.PixelFormat();
        }
    }
}
