/*
 * Describes one dimension line by its two end points, four arrow flags, a main label and optional
 * texts above and below it, and fixes the main label's position once, in the constructor; that
 * placement handles only vertical and horizontal lines.
 */
using System.Windows;

namespace DeviceGraphics.ViewModel
{
    public class LineItemViewModel : BaseItemViewModel
    {
        private string upperText;
        private string bottomText;
        private string text;

        /// <summary>
        /// Position and TopLeft both start at (x1, y1), and the endpoints are kept as given, so
        /// TopLeft may lie right of or below BottomRight. Arrow flags start false and are usually
        /// set by an object initializer, which runs after this constructor.
        /// </summary>
        public LineItemViewModel(double x1, double y1, double x2, double y2, string txt = null, string upperText = null, string bottomText = null) : base(x1, y1)
        {
            TopLeft = new Point(x1, y1);
            BottomRight = new Point(x2, y2);
            Text = txt;
            UpperText = upperText;
            BottomText = bottomText;
            HasUpArrow = HasDownArrow = HasLeftArrow = HasRightArrow = false;
            CalculateLabelPosition();
        }        

        public string UpperText
        {
            get
            {
                return upperText;
            }
            set
            {
                SetProperty(ref upperText, value);
                // Also announces HasUpperText, which is derived from this value; BottomText and
                // Text follow the same pattern for HasBottomText and HasLabel.
                RaisePropertyChanged(() => HasUpperText);
            }
        }
        public string BottomText
        {
            get
            {
                return bottomText;
            }
            set
            {
                SetProperty(ref bottomText, value);
                RaisePropertyChanged(() => HasBottomText);
            }
        }
        public Point TopLeft { get; set; }
        public Point BottomRight { get; set; }       
        public Point LabelPosition { get; set; }
        public bool HasLeftArrow { get; set; }
        public bool HasRightArrow { get; set; }
        public bool HasUpArrow { get; set; }
        public bool HasDownArrow { get; set; }
        public bool HasUpperText { get { return !string.IsNullOrEmpty(UpperText); } }
        public bool HasBottomText { get { return !string.IsNullOrEmpty(BottomText); } }
        public bool HasLabel { get { return !string.IsNullOrEmpty(Text); } }

        public string Text
        {
            get
            {
                return text;
            }
            set
            {
                SetProperty(ref text, value);
                RaisePropertyChanged(() => HasLabel);
            }
        }

        /// <summary>
        /// True when both X values match, which also covers a zero-length line; false when only the
        /// Y values match; null for a diagonal.
        /// </summary>
        public bool? IsVerticalLine
        {
            get
            {
                if (TopLeft.X == BottomRight.X) return true;
                if (TopLeft.Y == BottomRight.Y) return false;
                return null;
            }
        }

        /// <summary>
        /// Puts the label at the midpoint along the line's own axis, e.g. (25, 117) to (25, 220)
        /// gives (25, 168.5). A diagonal leaves LabelPosition at (0, 0), and later changes to
        /// TopLeft or BottomRight do not move the label.
        /// </summary>
        private void CalculateLabelPosition()
        {
            Point labelPosition = new Point(0, 0);

            if (IsVerticalLine.HasValue)
            {
                if (IsVerticalLine.Value)
                {
                    labelPosition.X = TopLeft.X;
                    labelPosition.Y = (TopLeft.Y + BottomRight.Y) / 2.0;
                }

                else
                {
                    labelPosition.X = (TopLeft.X + BottomRight.X) / 2.0;
                    labelPosition.Y = TopLeft.Y;
                }

                LabelPosition = labelPosition;
            }
        }
    }
}
