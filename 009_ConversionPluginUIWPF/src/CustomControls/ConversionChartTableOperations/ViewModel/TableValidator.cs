using ConversionChartTable.UI.WPF.ViewModels;

namespace ConversionPlugin.UI.WPF.CustomControls.ConversionChartTableOperations.ViewModel
{
    /// <summary>
    /// The conversion page's table rules; a wet calibration builds the table point by point, so
    /// there one point is enough.
    /// </summary>
    public class TableValidator : DefaultTableValidator
    {
        private bool asAddAdditionalPoint;

        public bool AsAddAdditionalPoint
        {
            get { return this.asAddAdditionalPoint; }
            set
            {
                this.asAddAdditionalPoint = value;
                this.MinimumRowCount = value ? 1 : 2;
            }
        }
    }
}
