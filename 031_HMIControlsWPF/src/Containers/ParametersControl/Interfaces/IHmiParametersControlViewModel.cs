using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// View model behind the parameter list: it is initialized once, fed device arguments, and asked
  /// for the edited values back.
  /// </summary>
  public interface IHmiParametersControlViewModel {
    /// <summary>
    /// Initializes the plugin with a text table and a set of arguments.
    /// </summary>
    void InitializePlugin(ITextTable txtTable, IList<IArgument> arguments);

    /// <summary>
    /// Gets the text table. This is simply storing the same value as was passed in via the initialize method.
    /// </summary>
    /// <value>The text table.</value>
    ITextTable TextTable { get; }

    /// <summary>
    /// Closes this instance.
    /// </summary>
    void Close();

    /// <summary>
    /// This is called only at View init to pass the DTM signal data to the list of parameters. Updates all parameters with set of IArgument.
    /// </summary>
    /// <param name="arguments">The arguments.</param>
    void UpdateData(IList<IArgument> arguments);

    /// <summary>
    /// Triggers update change when a parameter in the list has been updated. TempValue => value entered by the user but not yet committed.
    /// </summary>
    void TriggerUpdateChange(IList<IArgument> arguments);
    /// <summary>
    /// Returns the arguments holding the current parameter values, built from the given list, for
    /// writing back to the device.
    /// </summary>
    IList<IArgument> GetData(IList<IArgument> arguments);

    /// <summary>
    /// Forwarded language change, so that every parameter row can refresh its translated texts.
    /// </summary>
    void OnLanguageChanged();
  }
}
