/*
 * Base for every drawable item: stores one anchor Point, set from the constructor's x and y, and
 * writes it through the inherited SetProperty helper.
 */
using HMI.UI.Utils;
using System.Windows;

namespace DeviceGraphics.ViewModel
{
    public class BaseItemViewModel : NotificationObject, IDrawItem
    {
        private Point position;

        public BaseItemViewModel(double x, double y)
        {
            Position = new Point(x, y);
        }

        public Point Position
        {
            get
            {
                return position;
            }
            set
            {
                SetProperty(ref position, value);
            }
        }

    }
}
