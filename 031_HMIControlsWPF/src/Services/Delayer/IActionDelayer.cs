using System;
using System.Windows;

namespace HMI.Controls.WPF.Services.Delayer {
  /// <summary>
  /// Dispatcher Action delayer
  /// </summary>
  public interface IActionDelayer
  {
    /// <summary>
    /// Initializes with a dealy time 
    /// </summary>
    /// <param name="delay"></param>
    /// <param name="action"></param>
    void Initialize(int delay, Action action);
    /// <summary>
    /// Sets a new delay time (ms) for the delayed action
    /// </summary>
    /// <param name="newDelay"></param>
    void SetNewDaly(int newDelay);
    /// <summary>
    /// Commit the Action: if delay time has been reached then action will run otherwise delay is reset.
    /// </summary>
    void DelayAction();
    /// <summary>
    /// Cancel the Delay.
    /// </summary>
    void Cancel();
  }
}
