/*
 * Holds one x/y coordinate pair as a bindable view-model object. Both values are written through
 * SetProperty from the NotificationObject base, and the parameterless constructor leaves both at
 * 0.
 */
using HMI.UI.Utils;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    /// <summary>
    /// Simple class to provide a setter and getter for the XValue and the YValue.
    /// </summary>
    public class ChartPoint : NotificationObject
    {
        public ChartPoint()
        {
        }

        public ChartPoint(double x, double y)
        {
            // Assigns through the properties rather than the backing fields, so constructor values
            // also go through SetProperty.
            this.XValue = x;
            this.YValue = y;
        }

        private double xValue;
        public double XValue
        {
            get
            {
                return this.xValue;
            }
            set
            {
                SetProperty(ref this.xValue, value);
            }
        }
        private double yValue;
        public double YValue
        {
            get
            {
                return this.yValue;
            }
            set
            {
                SetProperty(ref this.yValue, value);
            }
        }
    }
}
