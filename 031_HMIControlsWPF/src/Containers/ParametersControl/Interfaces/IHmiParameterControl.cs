using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// Contract for one editable parameter row: it carries the value, its display form, units, range
  /// and state, and converts to and from IArgument.
  /// </summary>
  public interface IHmiParameterControl {

    #region parameters
    /// <summary>
    /// Gets the parameter id.
    /// </summary>
    /// <value>The parameter id.</value>
    string ParamId { get; }
    /// <summary>
    /// Gets or sets the label text.
    /// </summary>
    /// <value>The label text.</value>
    string LabelText { get; set; }
    /// <summary>
    /// Gets or sets the displayed value.
    /// </summary>
    /// <value>The Value.</value>
    string Value { get; set; }
    /// <summary>
    /// Gets or sets the displayed value in the UI. DisplayValue is a function of Value (usually Value * scale factor and formatted using format string).
    /// </summary>
    /// <value>The Value displayed in the UI.</value>
    string DisplayValue { get; set; }
    /// <summary>
    /// Gets or sets the default value.
    /// </summary>
    /// <value>The default value.</value>
    string DefaultValue { get; set; }
    /// <summary>
    /// Gets or sets the user friendly engineering units.
    /// </summary>
    /// <value>The engineering units.</value>
    string Units { get; set; }
    /// <summary>
    /// Gets the type of the param.
    /// </summary>
    /// <value>The type of the param.</value>
    ParameterType ParamType { get; }
    /// <summary>
    /// Gets or sets the tool tip.
    /// </summary>
    /// <value>The tool tip.</value>
    string ToolTip { get; set; }
    /// <summary>
    /// Gets or sets the state of the icon.
    /// </summary>
    /// <value>The state of the icon.</value>
    ParameterIconState IconState { get; set; }
    /// <summary>
    /// Gets or sets a value indicating whether this instance is visible.
    /// </summary>
    /// <value><c>true</c> if this instance is visible; otherwise, <c>false</c>.</value>
    bool IsVisible { get; set; }
    /// <summary>
    /// Gets or sets a value indicating whether this instance is enabled.
    /// </summary>
    /// <value><c>true</c> if this instance is enabled; otherwise, <c>false</c>.</value>
    bool IsEnabled { get; set; }
    /// <summary>
    /// Gets or sets a value indicating whether this instance is valid.
    /// </summary>
    /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
    bool IsValid { get; set; }
    /// <summary>
    /// Gets or sets a value indicating whether this instance is modified.
    /// </summary>
    /// <value><c>true</c> if this instance is modified; otherwise, <c>false</c>.</value>
    bool IsModified { get; set; }
    /// <summary>
    /// Gets or sets the help id
    /// </summary>
    /// <value>The help id.</value>
    string HelpId { get; set; }
    /// <summary>
    /// Gets or sets the context menu source.
    /// </summary>
    /// <value>The context menu source.</value>
    IList<IHmiParameterControlContextMenuItem> ContextMenuSource { get; }

    /// <summary>
    /// Creates a parameter control from an IArgument.
    /// </summary>
    /// <param name="a"></param>
    void FromIArgument(IArgument a);

    /// <summary>
    /// Creates an IArgument from the parameter control. Containing the DTMSignal id and its value.
    /// </summary>
    /// <returns></returns>
    IArgument ToUpdateDtmArgument();

    /// <summary>
    /// Gets a value indicating whether this instance is help tool tip open.
    /// </summary>
    /// <value><c>true</c> if this instance is help tool tip open; otherwise, <c>false</c>.</value>
    bool IsHelpToolTipOpen { get; }

    /// <summary>
    /// Gets the range of the limits values.
    /// </summary>
    /// <value>The range.</value>
    string Range { get; }

    /// <summary>
    /// Limits used to judge the entered value; Range is the text form of the same limits shown to
    /// the user.
    /// </summary>
    IParamRange ParamRange { get; }

    /// <summary>
    /// Tells whether the given argument belongs to this row, so that incoming updates can be routed
    /// to the matching control.
    /// </summary>
    bool IsDataModelParameter(IArgument param);

    /// <summary>
    /// Called after a language switch so that label, units, tool tip and other translated texts are
    /// reloaded.
    /// </summary>
    void LanguageHasChanged();

    /// <summary>
    /// Applies a fresh argument to an existing row, as opposed to FromIArgument, which builds the
    /// row from scratch.
    /// </summary>
    void UpdateArgument(IArgument arg);

    /// <summary>
    /// Validates raw user input; the outcome is expected to show through IsValid and IconState.
    /// </summary>
    void CheckInput(object inpuut);

    #endregion
  }
}
