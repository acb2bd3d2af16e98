namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// The enabled parameter type, static numbering to ease any possible switch case.
  /// </summary>
  public enum ParameterType {
    /// <summary>
    /// None is the default value of the enum.
    /// </summary>
    None,
    Textbox,
    Numeric,
    Combobox,
    Listbox,
    /// <summary>
    /// Separator is a visual divider and holds no value.
    /// </summary>
    Separator
  }
}
