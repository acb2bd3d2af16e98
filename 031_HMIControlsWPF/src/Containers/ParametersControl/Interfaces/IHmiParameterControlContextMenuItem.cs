using System.Drawing;
using System.Windows.Input;

namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// One entry in a parameter row's context menu; Command performs the action and HotKey with
  /// HotKeyText give its shortcut.
  /// </summary>
  public interface IHmiParameterControlContextMenuItem {

    /// <summary>
    /// Gets the context menu item name.
    /// </summary>
    /// <value>The name.</value>
    string Name { get; }
    /// <summary>
    /// Gets the context menu item icon.
    /// </summary>
    /// <value>The icon.</value>
    Brush Icon { get; }
    /// <summary>
    /// Gets the context menu item action.
    /// </summary>
    /// <value>The command.</value>
    ICommand Command { get; }
    /// <summary>
    /// Gets the hot key.
    /// </summary>
    /// <value>The hot key.</value>
    Key HotKey { get; } 
    /// <summary>
    /// Gets the hot key text.
    /// </summary>
    /// <value>The hot key text.</value>
    string HotKeyText { get; }
  }
}
