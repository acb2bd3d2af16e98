/*
 * Describes one toolbar button: an image path, the command it runs and a resource key for its
 * text. Only ToolTip raises change notifications; it is not set by the constructor and is assigned
 * afterwards.
 */
using HMI.UI.Utils;
using System.Windows;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    public class ConversionChartTableToolBarItemModel : NotificationObject
    {
        private string toolTip;
        public ConversionChartTableToolBarItemModel(string imagePath, DelegateCommand cmd, string resourceKeyText)
        {
            this.ImagePath = imagePath;
            this.Command = cmd;
            this.ResourceKeyText = resourceKeyText;
        }
        public string ImagePath { get; set; }

        public string ToolTip
        {
            get
            {
                return this.toolTip;
            }
            set
            {
                SetProperty(ref this.toolTip, value);
            }
        }

        public DelegateCommand Command { get; set; }

        /// <summary>
        /// Fixed at construction, because the setter is private.
        /// </summary>
        public string ResourceKeyText { get; private set; }
    }
}
