/*
 * Once loaded, this WPF decorator scales its child by the inverse of the device DPI transform,
 * cancelling system display scaling.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace HMI.Utils.Display {
    public class DPIAdapter : Decorator {
        public DPIAdapter() : base() {
            Loaded += (s, e) =>
            {
                Matrix m = PresentationSource.FromVisual(this).CompositionTarget.TransformToDevice;
                // At 150% scaling M11 is 1.5, giving a scale of about 0.667.
                ScaleTransform scaleTransform = new ScaleTransform(1 / m.M11, 1 / m.M22);
                if (scaleTransform.CanFreeze)
                {
                    scaleTransform.Freeze();
                }

                LayoutTransform = scaleTransform;
            };
        }
    }
}
