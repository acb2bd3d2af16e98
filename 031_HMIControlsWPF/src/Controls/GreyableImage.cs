/*
 * Renders an Image greyed out and half transparent while IsEnabled is false. A static constructor
 * hooks a change callback into IsEnabled for this type. On disable, the callback reloads the
 * bitmap from the Source's URI text, shows a grey conversion masked by the original, and restores
 * colour on enable.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace HMI.Controls.WPF.Controls
{
    public class GreyableImage : Image
    {
        static GreyableImage()
        {
            IsEnabledProperty.OverrideMetadata(typeof(GreyableImage), new FrameworkPropertyMetadata(true, OnGreyScaleImageIsEnabledPropertyChanged));
        }

        private static void OnGreyScaleImageIsEnabledPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs args)
        {
            GreyableImage img = source as GreyableImage;
            Boolean enabled = Convert.ToBoolean(args.NewValue);
            if (img != null)
            {
                if (!enabled)
                {
                    if (img.Source == null) return;
                    // Source.ToString() must yield an absolute URI, since the bitmap is reloaded
                    // from that text.
                    BitmapImage src = new BitmapImage(new Uri(img.Source.ToString()));
                    // Gray32Float carries no alpha, so the original bitmap is used as an opacity
                    // mask to keep transparent areas transparent.
                    img.Source = new FormatConvertedBitmap(src, PixelFormats.Gray32Float, null, 0);
                    img.OpacityMask = new ImageBrush(src);
                    img.Opacity = 0.5;
                }
                else
                {
                    // When Source is still the grey FormatConvertedBitmap, restores the
                    // reloaded bitmap.
                    FormatConvertedBitmap grey = img.Source as FormatConvertedBitmap;
                    if (grey != null) img.Source = grey.Source;
                    img.OpacityMask = null;
                    img.Opacity = 1;
                }
            }
        }
    }
}
