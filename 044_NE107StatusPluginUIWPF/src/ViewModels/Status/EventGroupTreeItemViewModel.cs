/*
 * A tree node for an event group under a category, labelled "category label - group name" and
 * shown with the category's icon in semi-bold at size 24. The node never reports itself as
 * selected. Setting the selection forwards it to the first child item, so selecting the group node
 * selects its first entry.
 */
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using System.Linq;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
  /// <summary>
  /// Represents View Model for event group
  /// </summary>
  /// <inheritdoc/>
  internal class EventGroupTreeItemViewModel : StatusTreeItemViewModel
  {
    private const string DefaultLabelStyleName = "SemiBold";
    private const int DefaultIcoSize = 24;

    /// <summary>
    /// Initializes a new instance of the <see cref="EventGroupTreeItemViewModel"/> class.
    /// </summary>
    public EventGroupTreeItemViewModel(EventGroupViewModel group, CategoryViewModel category, CategoryStatusViewModel owner) : base(category, owner)
    {
      EventGroup = group;
      Label = category.Label + " - " + group.Name;
    }

    public EventGroupViewModel EventGroup { get; private set; }

    public string IconPath => Category.IconPath;

    public int IconSize => DefaultIcoSize;

    public string LabelStyle => DefaultLabelStyleName;

    public override bool IsSelected
    {
      get => false;
      set
      {
        // With no child items, the set is ignored.
        if (StatusItems != null && StatusItems.Count > 0)
        {
          StatusItems.First().IsSelected = value;
        }
      }
    }
  }
}
