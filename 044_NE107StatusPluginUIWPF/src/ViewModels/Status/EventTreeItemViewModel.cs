/*
 * A tree leaf for a single event, labelled with the event's name and shown with a fixed bullet
 * icon at size 16 in the normal style. It keeps a link to its parent group node. Selecting it
 * stores the flag and then tells the owning category status view model; clearing it only stores
 * the flag.
 */
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
  /// <summary>
  /// Represents View Model for single event
  /// </summary>
  internal class EventTreeItemViewModel : StatusTreeItemViewModel
  {
    const string EventIconUri = "pack://application:,,,/NE107StatusHandlingPlugin;component/UI/Resources/bullet.png";
    private const string DefaultLabelStyleName = "Normal";
    private const int DefaultIcoSize = 16;

    private bool isSelected;

    public EventTreeItemViewModel(EventViewModel singleEvent, CategoryViewModel category, CategoryStatusViewModel owner, EventGroupTreeItemViewModel parent) : base(category, owner)
    {
      Event = singleEvent;
      Parent = parent;
      Label = singleEvent.Name;
    }


    public EventViewModel Event { get; private set; }

    public EventGroupTreeItemViewModel Parent { get; private set; }

    public string IconPath => EventIconUri;

    public int IconSize => DefaultIcoSize;

    public string LabelStyle => DefaultLabelStyleName;

    public override bool IsSelected
    {
      get => isSelected;
      set
      {
        // The flag is stored before the owner is notified, so the owner already sees this item as
        // selected when it handles the change.
        SetProperty(ref isSelected, value);

        if (value)
        {
          Owner.OnSelectionChanged(this);
        }
      }
    }
  }
}
