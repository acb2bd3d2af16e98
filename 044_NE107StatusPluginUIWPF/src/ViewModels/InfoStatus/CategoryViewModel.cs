using HMI.UI.Utils;
using NE107.Business.Payload.Components;
using NE107StatusPlugin.UI.WPF.ViewModels.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus
{
    /// <summary>
    /// View model for category.
    /// </summary>
    public class CategoryViewModel : NotificationObject
    {
        #region Constructors
        /// <summary>
        /// Constructor of class <see cref="CategoryViewModel"/>.
        /// </summary>
        /// <param name="iconPath"> Path of the icon as <see cref="string"/>.</param>
        /// <param name="description"> The description. </param>
        /// <param name="label"> The label. </param>  
        public CategoryViewModel(string iconPath, string description, string label)
        {
            // Values are taken once; the properties raise no change notification.
            IconPath = iconPath;
            Description = description;
            Label = label;
        }
        #endregion

        #region Properties

        #region Template properties

        /// <summary> Gets the label.</summary>   
        public string Label { get; protected set; }

        /// <summary> Gets the description.</summary>        
        public string Description { get; protected set; }

        /// <summary> Gets the path of the icon.</summary>        
        public string IconPath { get; protected set; }

        /// <summary> Gets the width of the label.</summary>        
        public int CategoryLabelWidth
        {
            // Same width for every category so labels line up in a column.
            get { return Constants.CategoryColumnWidth; }
        }

        #endregion

        #endregion
    }
}
