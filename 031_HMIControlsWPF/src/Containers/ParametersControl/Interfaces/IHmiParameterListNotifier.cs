using System.Collections.Generic;

namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// A notifier for the parameter view: HmiParametersControl
  /// </summary>
  public interface IHmiParameterListNotifier {
    /// <summary>
    /// Tells the view that the list of parameters has changed.
    /// </summary>
    /// <param name="list"></param>
    void UpdateList(IList<IHmiParameterControl> list);
  }
}
