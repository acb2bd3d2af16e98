using HMI.UI.Utils;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using System.Collections.ObjectModel;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
  /// <summary>
  /// Abstract class to represent common functionality for status tree items
  /// </summary>
  /// <inheritdoc/>
  internal abstract class StatusTreeItemViewModel : NotificationObject, IStatusTreeItemViewModel
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="StatusTreeItemViewModel"/> class.
    /// </summary>
    protected StatusTreeItemViewModel(CategoryViewModel category, CategoryStatusViewModel owner)
    {
      Category = category;
      Owner = owner;
      // Starts with an empty child list, so StatusItems is non-null unless it is replaced later
      // through its public setter.
      StatusItems = new ObservableCollection<IStatusTreeItemViewModel>();
    }

    public string Label { get; protected set; }

    public CategoryViewModel Category { get; private set; }

    public CategoryStatusViewModel Owner { get; private set; }

    /// <summary>
    /// Each row type defines its own selection behaviour.
    /// </summary>
    public abstract bool IsSelected { get; set; }

    public ObservableCollection<IStatusTreeItemViewModel> StatusItems { get; set; }
  }
}
