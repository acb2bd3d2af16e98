namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces {
  /// <summary>
  /// Icon shown next to a parameter; None shows no marker.
  /// </summary>
  public enum ParameterIconState {
    None,
    /// <summary>
    /// Graphically represent a change state of a parameter.
    /// </summary>
    Changed,
    /// <summary>
    /// Graphically represent an invalid state of a parameter.
    /// </summary>
    Invalid
  }
}
