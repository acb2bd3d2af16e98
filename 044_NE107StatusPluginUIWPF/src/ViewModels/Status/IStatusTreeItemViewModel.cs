using System.Collections.ObjectModel;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
    /// <summary>
    /// View model for tree item source.
    /// </summary>
    public interface IStatusTreeItemViewModel
    {
        #region Template properties
        /// <summary> Gets the label.</summary>   
        string Label { get; }
        /// <summary> Gets the category of the item.</summary>        
        CategoryViewModel Category { get; }
        /// <summary> Gets or sets the value indicating if the item is selected.</summary>   
        bool IsSelected { get; set; }
        /// <summary> Gets the owner as type of <see cref="CategoryStatusViewModel"/>.</summary> 
        CategoryStatusViewModel Owner { get; }
        /// <summary> Gets or sets collection of type <see cref="IStatusTreeItemViewModel"/>.</summary>   
        ObservableCollection<IStatusTreeItemViewModel> StatusItems { get; set; }
        #endregion
    }
}
