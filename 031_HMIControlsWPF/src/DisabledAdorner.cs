/*
 * Draws a translucent light overlay over an adorned element, with a centred grey "Disabled" label
 * set into a dashed horizontal line near the bottom. The brush, pen and formatted text are static
 * and shared by every instance.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace HMI.Controls.WPF
{
    internal class DisabledAdorner : Adorner
    {
        private const String LabelDisabled = "Disabled";

        /// <summary>
        /// Alpha 210 of 255 lets the content show faintly through.
        /// </summary>
        private static readonly SolidColorBrush OverlayBackground = new SolidColorBrush(Color.FromArgb(210,250,250,250));

        private static readonly Pen LinePen = new Pen(new SolidColorBrush(Color.FromRgb(190, 190, 190)), 2);

        /// <summary>
        /// Built once at type initialisation with the culture current at that moment.
        /// </summary>
        private static readonly FormattedText Text = new FormattedText(LabelDisabled,
                                                                       CultureInfo.CurrentCulture,
                                                                       FlowDirection.LeftToRight,
                                                                       new Typeface("Arial"),
                                                                       14,
                                                                       Brushes.Gray);

        public DisabledAdorner(UIElement adornedElement) : base(adornedElement)
        {
            // Frozen brushes and pens are read-only and can be shared by all instances. The pen's
            // dash style must be set before freezing, and the IsFrozen check makes that happen
            // only once.
            if (!OverlayBackground.IsFrozen)
            {
                OverlayBackground.Freeze();
            }

            if (!LinePen.IsFrozen)
            {
                LinePen.DashStyle = DashStyles.Dash;
                LinePen.Freeze();
            }
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            var visualBounds = new Rect(AdornedElement.RenderSize);
            drawingContext.DrawRectangle(OverlayBackground, null, visualBounds);

            // Centred horizontally, with the text's vertical centre at 90% of the height. Width
            // 200 and text width 50 put the label at x 75.
            drawingContext.DrawText(Text, new Point((visualBounds.Width - Text.Width) / 2, (visualBounds.Height * 0.9) - (Text.Height / 2)));

            var lineLeftStartPoint = new Point(0.0, visualBounds.Height * 0.9);
            // Each line stops 12 units short of the label. With width 200 and text width 50, the
            // left line runs 0 to 63 and the right line runs 137 to 200.
            var lineLeftEndPoint = new Point((visualBounds.Width - Text.Width) / 2.0 - 12, visualBounds.Height * 0.9);

            drawingContext.DrawLine(LinePen, lineLeftStartPoint, lineLeftEndPoint);

            var lineRightStartPoint = new Point((visualBounds.Width - Text.Width) / 2.0 + Text.Width + 12, visualBounds.Height * 0.9);
            var lineRightEndPoint = new Point(visualBounds.Width, visualBounds.Height * 0.9);

            drawingContext.DrawLine(LinePen, lineRightStartPoint, lineRightEndPoint);
        }
    }
}
